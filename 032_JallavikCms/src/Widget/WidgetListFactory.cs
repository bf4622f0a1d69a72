using Jallavik.Cms.Widget;

namespace Jallavik.Cms.Widget
{ 
    /// <summary>
    /// Handle spawning of contoller
    /// Has a version of the data model object for the widget
    /// </summary>
    public class WidgetListFactory
    {
        private static IWidgetListModel _dataModel;

        /// <summary>
        /// Model for the widgetlist view
        /// </summary>
        /// <returns></returns>
        public static IWidgetListModel GetModel()
        {
            // Resolved through ObjectFactory on each call; the static _dataModel field stays
            // unused.
            return Jallavik.Cms.ObjectFactory.GetWidgetListModel();
        }

        /// <summary>
        /// Controller for the widgetlist view
        /// </summary>
        /// <returns></returns>
        public static IWidgetListController GetController(IWidgetListView view)
        {
            // Each controller created here performs its own licence check on the supplied view.
            return new WidgetListController(view);
        }
    }
}
