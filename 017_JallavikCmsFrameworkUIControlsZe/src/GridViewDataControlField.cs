using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.UI;
using System.Web.UI.WebControls;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Base of the ZenteTo GridView's input columns (check box, radio button, select list): each
    /// header and data cell holds the column's template (an IGridViewDataControlField user control
    /// under the server-control template path), which the column fills after the grid binds a row,
    /// with the row's key values and the posted (dirty) state of its fields.
    /// </summary>
    public abstract class GridViewDataControlField : DataControlField
    {
        private GridView gridView;
        private GridViewRow currentRow;

        /// <summary>
        /// The column's ID; it names the column in posted dirty fields and in ZenteToColumns.
        /// </summary>
        public string ID { get; set; }

        /// <summary>
        /// The template of the current cell.
        /// </summary>
        protected Control Template { get; private set; }

        /// <summary>
        /// The template's path under the server-control template path.
        /// </summary>
        protected abstract string TemplatePath { get; }

        /// <summary>
        /// The client name of the column's inputs.
        /// </summary>
        protected string FieldName
        {
            get { return "zenteto-gridview-" + this.GetGridView(this.Control).ClientID + "-column-" + this.ID; }
        }

        /// <summary>
        /// The client ID of the current row's input.
        /// </summary>
        protected string FieldClientID
        {
            get { return this.FieldName + "-row-" + (this.currentRow == null ? -1 : this.currentRow.RowIndex); }
        }

        /// <summary>
        /// The form field under which the grid's dirty fields are posted.
        /// </summary>
        protected string DirtyFieldsName
        {
            get { return this.GetGridView(this.Control).DirtyFieldsFieldName; }
        }

        /// <summary>
        /// The posted changes of this column.
        /// </summary>
        protected List<GridViewDirtyField> DirtyFields
        {
            get
            {
                GridViewDirtyFields columnFields = this.GetGridView(this.Control).DirtyFields.Find(x => x.ID == this.ID);
                if (columnFields == null)
                {
                    columnFields = new GridViewDirtyFields { ID = this.ID };
                    this.GetGridView(this.Control).DirtyFields.Add(columnFields);
                }
                return columnFields.DirtyFields;
            }
        }

        /// <summary>
        /// Whether the current row's input was changed on the client.
        /// </summary>
        protected bool IsDirty
        {
            get { return this.DirtyFields.Exists(x => x.FieldClientID == this.FieldClientID); }
        }

        /// <summary>
        /// The ZenteTo GridView that holds the column.
        /// </summary>
        protected GridView GetGridView(Control control)
        {
            while (control != null && !(control is GridView))
            {
                control = control.Parent;
            }
            return (GridView)control;
        }

        /// <summary>
        /// Fills the current row's template once the grid has bound the row.
        /// </summary>
        protected abstract void GridView_AfterRowDataBound(GridViewRowEventArgs e, List<String> fieldIds, Dictionary<String, String> fieldValues, Dictionary<String, String> valueFields);

        /// <summary>
        /// Creates the styles that markup did not set.
        /// </summary>
        protected abstract void GridViewDataControlField_InitializeDefaultStyles();

        public override bool Initialize(bool sortingEnabled, Control control)
        {
            bool result = base.Initialize(sortingEnabled, control);
            this.GridViewDataControlField_InitializeDefaultStyles();
            if (this.gridView != null)
            {
                this.gridView.ZenteToAfterRowDataBound -= this.OnAfterRowDataBound;
            }
            this.gridView = this.GetGridView(control);
            if (this.gridView != null)
            {
                this.gridView.ZenteToAfterRowDataBound += this.OnAfterRowDataBound;
            }
            return result;
        }

        public override void InitializeCell(DataControlFieldCell cell, DataControlCellType cellType, DataControlRowState rowState, int rowIndex)
        {
            if (cellType == DataControlCellType.Footer)
            {
                base.InitializeCell(cell, cellType, rowState, rowIndex);
                return;
            }
            Jallavik.Cms.Interfaces.Context.ICmsContextService contextService = ServiceFactory.CreateCmsContextService();
            this.Template = this.Control.Page.LoadControl(contextService.ServerControlTemplatePath + this.TemplatePath);
            cell.Controls.Add(this.Template);
        }

        private void OnAfterRowDataBound(object sender, GridViewRowEventArgs e)
        {
            if (e.Row.RowType != DataControlRowType.Header && e.Row.RowType != DataControlRowType.DataRow)
            {
                return;
            }
            int index = this.gridView.Columns.IndexOf(this);
            if (index < 0 || index >= e.Row.Cells.Count || e.Row.Cells[index].Controls.Count == 0)
            {
                return;
            }
            this.currentRow = e.Row;
            this.Template = e.Row.Cells[index].Controls[0];

            // The row's values of the grid's data keys identify the row in its dirty field; the
            // columns add no value fields of their own.
            List<string> fieldIds = new List<string>(this.gridView.DataKeyNames ?? new string[0]);
            Dictionary<string, string> fieldValues = new Dictionary<string, string>();
            Dictionary<string, string> valueFields = new Dictionary<string, string>();
            if (e.Row.DataItem != null)
            {
                foreach (string key in fieldIds)
                {
                    string value = Convert.ToString(DataBinder.Eval(e.Row.DataItem, key));
                    fieldValues[key] = value;
                }
            }
            this.GridView_AfterRowDataBound(e, fieldIds, fieldValues, valueFields);
            this.Template.DataBind();
        }
    }

    /// <summary>
    /// What a column hands its cell's template for one row.
    /// </summary>
    public class GridViewDataControlFieldEventArgs : EventArgs
    {
        public GridViewRow GridViewRow { get; set; }

        public string FieldClientID { get; set; }

        public string FieldName { get; set; }

        /// <summary>
        /// The row's serialized dirty field.
        /// </summary>
        public string FieldValue { get; set; }

        public string ToolTip { get; set; }

        public bool Enabled { get; set; }
    }
}
