/*
 * Defines widget operations: creating from a control URL and settings into a column, viewing and
 * removing by ID, editing, and moving to a column and order with a minimized state.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.PageBuilder;

namespace Jallavik.Cms.Widget
{
    public interface IWidgetController
    {
        void Create(string controlUrl, string settings, long columnId, bool isMinimized);
        void View(long id);
        void Edit(WidgetData widget);
        void Modify(WidgetData widget, long columnId, long order, bool isMinimized);
        void Remove(long id);
    }
}
