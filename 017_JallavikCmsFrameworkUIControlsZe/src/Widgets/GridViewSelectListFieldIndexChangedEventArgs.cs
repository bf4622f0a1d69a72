/*
 * Event data for a select-list index change: the column ID and its dirty field records.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public class GridViewSelectListFieldIndexChangedEventArgs : EventArgs
    {
        public string ColumnId { get; set; }
        public List<GridViewDirtyField> DirtyFields { get; set; }
    }
}
