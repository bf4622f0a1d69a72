/*
 * Describes where a widget of a given type is dropped: its drop zone, its column by Guid and by
 * numeric ID, its order position, a width with a separate unit string, and CSS class and framework
 * settings.
 */
using System;

namespace Jallavik.Cms.PageBuilder
{
    public interface IWidgetDropInfo
    {
        long widgetTypeID
        {
            get;
            set;
        }

        string dropZoneID
        {
            get;
            set;
        }
        Guid columnGuid
        {
            get;
            set;
        }
        long ColumnID
        {
            get;
            set;
        }
        long OrderID
        {
            get;
            set;
        }
        int Width
        {
            get;
            set;
        }
        string Unit
        {
            get;
            set;
        }
        string CssClass { get; set; }
        string CssFramework { get; set; }
    }
}
