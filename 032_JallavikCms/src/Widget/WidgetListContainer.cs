
/*
 * Pairs a controller that creates, shows and deletes a container and adds lists to it with a view
 * that renders the container and its lists.
 */
namespace Jallavik.Cms.Widget
{
    public interface IWidgetListContainerController
    {
        void Create(long id);
        void Show(long id);
        void AddWidgetList(long id);
        void Delete();
    }

    public interface IWidgetListContainerView : IView
    {
        void View(WidgetListContainerData widgetListContainer);
        void ViewWidgetList(WidgetListData widgetList);

        event LoadDelegate Load;

        WidgetListContainerData WidgetListContainer { get; }
    }
}
