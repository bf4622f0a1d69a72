
/*
 * Pairs a controller that views, lists, edits and updates widget types by title, button text,
 * control URL, settings and active flag with a view that shows one type, many types, or a type for
 * editing.
 */
namespace Jallavik.Cms.Widget
{
    public interface IWidgetTypeController
    {
        void View(long id);
        void List();
        void Edit(WidgetTypeData widgetType);
        void Update(long id, string title, string buttonText, string controlUrl, string settings, bool active);
    }

    public interface IWidgetTypeView : IView
    {
        WidgetTypeData WidgetType { get; }
        void View(WidgetTypeData widgetType);
        void List(WidgetTypeData[] widgetTypes);
        void Edit(WidgetTypeData widgetType);
    }
}
