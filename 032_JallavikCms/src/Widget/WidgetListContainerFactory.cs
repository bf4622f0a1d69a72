using Jallavik.Cms.Widget;

namespace Jallavik.Cms.Widget
{
    /// <summary>
    /// Handle spawning of contoller
    /// Has a version of the data model object for the widget
    /// </summary>
    public class WidgetListContainerFactory
    {
        /// <summary>
        /// Model for the widgetlist container
        /// </summary>
        /// <returns></returns>
        public static IWidgetListContainerModel GetModel()
        {
            // Delegates to ObjectFactory, which picks the concrete container model.
            return Jallavik.Cms.ObjectFactory.GetWidgetListContainerModel();
        }

        /// <summary>
        /// Controller for the widgetlist container
        /// </summary>
        /// <returns></returns>
        public static IWidgetListContainerController GetController(IWidgetListContainerView view)
        {
            // Each call builds a new controller, so the licence check and error reporting run
            // against this view.
            return new WidgetListContainerController(view);
        }
    }
}
