using Jallavik.Cms.Widget;

namespace Jallavik.Cms.Widget
{
    /// <summary>
    /// Handle spawning of contoller
    /// Has a version of the data model object for the widget
    /// </summary>
    public class WidgetTypeFactory
    {
        /// <summary>
        /// Get an instance of a model. Uses Data Provider or Metadata provider depending on configuration.
        /// </summary>
        /// <returns></returns>
        public static IWidgetTypeModel GetModel()
        {
            // The concrete widget type model is chosen by ObjectFactory on each call.
            return Jallavik.Cms.ObjectFactory.GetWidgetTypeModel();
        }

        /// <summary>
        /// Get an instance of a widget type controller
        /// </summary>
        /// <returns></returns>
        public static IWidgetTypeController GetController(IWidgetTypeView view)
        {
            // The controller checks the licence on construction and reports the result through
            // this view.
            return new WidgetTypeController(view);
        }
    }
}
