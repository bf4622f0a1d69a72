/*
 * Declares a base view that reports errors and notices, and a widget view that shows, creates,
 * displays settings for or removes a widget under its parent list view.
 */
using System.Web.UI;
using Jallavik.Cms.Common;
using Jallavik.Cms.PageBuilder;

namespace Jallavik.Cms.Widget
{
    public interface IView
    {
        void Error(string message);
        void Notify(string message);
    }

    public interface IWidgetView : IView
    {
        void View(WidgetData widget);
        void New(WidgetData widget);
        void ViewSettings(string settings);
        void Remove();

        IWidgetListView ParentView { get; set; }
        WidgetData Widget { get; }
    }
}
