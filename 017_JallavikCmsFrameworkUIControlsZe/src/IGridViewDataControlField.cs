/*
 * Contract for a grid view data control field. It covers header settings such as id, tooltip,
 * text, visibility and enabled state, along with a column id, the current row type and an
 * AutoPostBack flag. RowDataBound receives per-row event data, and SetDirtyFields passes in the
 * dirty field list together with the name to keep it under.
 */
using System.Collections.Generic;
using System.Web.UI.WebControls;

using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    public interface IGridViewDataControlField
    {
        bool Enabled { get; set; }
        string DirtyFieldsName { get; set; }
        string HeaderFieldId { get; set; }

        string HeaderFieldToolTip { get; set; }

        /// <summary>
        /// Gets or sets the header text for the field.
        /// </summary>
        string HeaderText { get; set; }
        bool AutoPostBack { get; set; }
        string ColumnId { get; set; }
        DataControlRowType RowType { get; set; }
        bool HeaderFieldVisible { get; set; }
        bool HeaderFieldEnabled { get; set; }

        void RowDataBound(GridViewDataControlFieldEventArgs e);
        void SetDirtyFields(List<GridViewDirtyField> dirtyFields, string dirtyFieldsName);
    }
}
