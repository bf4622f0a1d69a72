using Jallavik.Cms.Widget;

namespace Jallavik.Cms.Widget
{ 
    /// <summary>
    /// Handle spawning of contoller
    /// Has a version of the data model object for the widget
    /// </summary>
    public class WidgetFactory
    {
        private static IWidgetModel _dataModel;

        /// <summary>
        /// Get an instance of a model. Uses Data Provider or Metadata provider depending on configuration.
        /// </summary>
        /// <returns></returns>
        public static IWidgetModel GetModel()
        {
            // The model is resolved fresh on every call through ObjectFactory; the static field is
            // never read.
            return Jallavik.Cms.ObjectFactory.GetWidgetModel();
        }

        /// <summary>
        /// Get an instance of a widget controller that controls this widget
        /// </summary>
        /// <returns></returns>
        public static IWidgetController GetController(IWidgetView view)
        {
            // A new controller is built per call, and each one runs the licence check in its
            // constructor.
            return new WidgetController(view);
        }
    }
}
