/*
 * Plain data holders for a titled widget menu and its items, each item carrying an EventHandler
 * callback and tooltip text.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.PageBuilder
{
    public class PageBuilderMenu
    {
        public string Title = "WidgetMenu";
        public List<PageBuilderMenuItem> Items = new List<PageBuilderMenuItem>();
    }

    public class PageBuilderMenuItem
    {
        public EventHandler Callback;
        public string Title = "WidgetMenuItem";
        public string ToolTip = "WidgetMenu ToolTip";
    }
}
