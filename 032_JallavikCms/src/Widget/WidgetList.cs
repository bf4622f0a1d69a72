/*
 * Pairs a widget-list controller with a widget-list view. The controller creates, shows and
 * removes lists, reassigns a list to a container, and adds a widget type at an index. The view
 * renders a list or a single widget and links to its parent container view.
 */
using System.Web.UI;
using Jallavik.Cms.Common;
using Jallavik.Cms.PageBuilder;

namespace Jallavik.Cms.Widget
{
    public interface IWidgetListController
    {
        void Create(long containerId);
        void Show(long id);
        void Remove(long id);
        void Update(long id, long containerId);
        void AddWidget(long id, long widgetTypeId, long widgetIndex);
    }

    public interface IWidgetListView : IView
    {
        void View(WidgetListData widgetList);
        void ViewWidget(WidgetData widget);
        void Remove();

        event LoadDelegate Load;

        IWidgetListContainerView ParentView { get; set; }
        WidgetListData WidgetList { get; }
    }
}
