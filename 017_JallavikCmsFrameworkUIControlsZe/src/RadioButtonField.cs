using Jallavik.Cms.Framework.UI.Controls.ZenteTo;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Web;
using System.Web.Script.Serialization;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Grid column with one radio button per data row. At most one row stays checked: when a row
    /// binds as checked, every row bound before it is re-bound as unchecked.
    /// </summary>
    [Browsable(false)]
    [ToolboxItem(false)]
    [ParseChildren(true)]
    [Designer(typeof(ZenteToControlDesigner))]
    public class RadioButtonField : GridViewDataControlField
    {
        /// <summary>
        /// Column width and visibility are applied once per field instance, on the first row bound,
        /// whether header or data.
        /// </summary>
        private bool isColumnStyleDataBound;

        public RadioButtonField()
            : base()
        {
            // Holds every data-row cell bound so far, so a later checked row can reach back and
            // uncheck them.
            this.RadioButtonCellsData = new List<GridViewRadioButtonCellData>();
            this.isColumnStyleDataBound = false;
        }

        /// <summary>
        /// Overrides default updating behaviour for controls that have JSON data that must 
        /// be set during RowDataBound events.
        /// </summary>
        internal bool OverrideDirtyValue { get; set; }

        /// <summary>
        /// Our custom radiobuttonfield GridView column template 
        /// </summary>
        protected override string TemplatePath
        {
            get { return "/ZenteTo/GridViewRadioButtonField.ascx"; }
        }

        [Category("ZenteTo")]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public GridViewRadioButtonFieldHeaderStyle RadioButtonFieldHeaderStyle { get; set; }

        [Category("ZenteTo")]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public GridViewRadioButtonFieldItemStyle RadioButtonFieldItemStyle { get; set; }

        [Category("ZenteTo")]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public GridViewRadioButtonFieldColumnStyle RadioButtonFieldColumnStyle { get; set; }

        [Category("ZenteTo")]
        public event EventHandler<GridViewSelectedIndexChangedEventArgs> SelectedIndexChanged;

        private List<GridViewRadioButtonCellData> RadioButtonCellsData { get; set; }

        /// <summary>
        /// Uncheck all radio button fields of this column that were bound so far
        /// </summary>
        private void UncheckFields()
        {
            // FieldValue goes through JSON so that only OriginalState changes. The key and value
            // maps serialized at bind time stay as they were. Each cell's template is bound again
            // so the unchecked state is rendered.
            this.RadioButtonCellsData.ForEach(x => {
                x.FieldArgs.Checked = false;

                // get the field value and update it to reflect the unchecked state
                var fieldValue = Newtonsoft.Json.JsonConvert.DeserializeObject<GridViewDirtyField>(x.FieldArgs.FieldValue);
                fieldValue.OriginalState = "unchecked";
                x.FieldArgs.FieldValue = fieldValue.Serilaize();

                ((IGridViewDataControlField)x.Template).RowDataBound(x.FieldArgs);
                x.Template.DataBind();
            });
        }

        /// <summary>
        /// The sender is the grid control, not this field. Does nothing when no handler is
        /// attached.
        /// </summary>
        internal void RaiseZenteToSelectedIndexChanged(GridViewSelectedIndexChangedEventArgs e)
        {
            if (this.SelectedIndexChanged != null)
            {
                this.SelectedIndexChanged(this.Control, e);
            }
        }

        /// <summary>
        /// Controls on row data bound for each row the grid.
        /// </summary>
        /// <param name="e">The event arguments for each row in the grid</param>
        /// <param name="fieldIds">All the child column field IDs</param>
        /// <param name="fieldValues">All the child column field DataField for values</param>
        /// <param name="valueFields">All the child column field DataField for values</param>
        protected override void GridView_AfterRowDataBound(GridViewRowEventArgs e, List<string> fieldIds, Dictionary<string, string> fieldValues, Dictionary<string, string> valueFields)
        {
            // If radio button column visibility has not been updated, then update
            if (this.isColumnStyleDataBound == false)
            {
                // Bind to datasource
                this.RadioButtonFieldColumnStyle.DataBind();

                // Set the width of the header and item styles
                Unit columnWidth = this.RadioButtonFieldColumnStyle.Width;
                // The same width goes to the header and the items so the column stays one width.
                this.HeaderStyle.Width = this.RadioButtonFieldColumnStyle.Width;
                this.ItemStyle.Width = this.RadioButtonFieldColumnStyle.Width;

                // Set the visibility of the column
                this.Visible = this.RadioButtonFieldColumnStyle.Visible;
                // Set after the width and visibility are applied, so later rows skip this block.
                this.isColumnStyleDataBound = true;
            }

            JavaScriptSerializer js = new JavaScriptSerializer();

            switch (e.Row.RowType)
            {
                // The header ID follows a fixed pattern; for example, grid client ID "grid1" and
                // column ID "c2" give "zenteto-gridview-grid1-column-c2-header-radiobuttonfield".
                // AutoPostBack is on only when a SelectedIndexChanged handler is attached. Other
                // row types, such as footer or pager, fall through with no work.
                case DataControlRowType.Header:
                    // Bind to datasource
                    this.RadioButtonFieldHeaderStyle.DataBind();

                    // Emit the event
                    this.RadioButtonFieldHeaderStyle.RaiseZenteToDataBinding(e);

                    // Bind Field Item Template values
                    ((IGridViewDataControlField)this.Template).HeaderFieldId = "zenteto-gridview-" + this.GetGridView(Control).ClientID + "-column-" + this.ID + "-header-radiobuttonfield";
                    ((IGridViewDataControlField)this.Template).AutoPostBack = (this.SelectedIndexChanged == null ? false : true);
                    ((IGridViewDataControlField)this.Template).ColumnId = this.ID;

                    ((IGridViewDataControlField)this.Template).HeaderFieldToolTip = string.Empty;
                    ((IGridViewDataControlField)this.Template).HeaderFieldVisible = false;
                    ((IGridViewDataControlField)this.Template).HeaderFieldEnabled = false;

                    // Header text must come from RadioButtonFieldHeaderStyle. Setting HeaderText
                    // on the field throws on the first header bind, not when the markup is parsed.
                    if (!string.IsNullOrEmpty(this.HeaderText))
                    {
                        throw new ArgumentException("HeaderText property is not supported on RadioButtonField.  User <RadioButtonFieldHeaderStyle HeaderText=''> property instead.");
                    }

                    ((IGridViewDataControlField)this.Template).HeaderText = this.RadioButtonFieldHeaderStyle.HeaderText;

                    // Set dirty fields on header
                    ((IGridViewDataControlField)this.Template).SetDirtyFields(this.DirtyFields, this.DirtyFieldsName);

                    // Do not set fieldargs for header
                    break;

                // Each state starts from the item style's fixed value, and a named bound field
                // then overrides it.
                case DataControlRowType.DataRow:
                    // Bind to datasource
                    this.RadioButtonFieldItemStyle.DataBind();

                    // Emit the event
                    this.RadioButtonFieldItemStyle.RaiseZenteToDataBinding(e);

                    // Create the fieldargs post data binding
                    GridViewRadioButtonFieldEventArgs fieldArgs = new GridViewRadioButtonFieldEventArgs();
                    // Set visible
                    fieldArgs.RadioButtonVisible = this.RadioButtonFieldItemStyle.Visible;
                    if (!string.IsNullOrEmpty(this.RadioButtonFieldItemStyle.VisibleBoundField))
                    {
                        // The bound value must be a non-null Boolean, or the cast throws.
                        fieldArgs.RadioButtonVisible = (bool)DataBinder.Eval(e.Row.DataItem, this.RadioButtonFieldItemStyle.VisibleBoundField);
                    }
                    // Set enabled
                    fieldArgs.Enabled = this.RadioButtonFieldItemStyle.Enabled;
                    if (!string.IsNullOrEmpty(this.RadioButtonFieldItemStyle.EnabledBoundField))
                    {
                        fieldArgs.Enabled = (bool)DataBinder.Eval(e.Row.DataItem, this.RadioButtonFieldItemStyle.EnabledBoundField);
                    }
                    // check to see if any row contains dirty information that this row might need
                    GridViewDirtyField dirtyField = new GridViewDirtyField();
                    // The row's key and value field maps travel inside the serialized FieldValue.
                    dirtyField.FieldClientID = this.FieldClientID;
                    dirtyField.KeyFields = fieldValues;
                    dirtyField.ValueFields = valueFields;

                    // see if there is a dirty field in the checked state
                    GridViewDirtyField d = this.DirtyFields.Find(x => x.DirtyState == "checked");
                    // A pending "checked" edit takes precedence over the data unless
                    // ForceCheckedValue is set. Only the first such edit in DirtyFields is used.
                    if (d != null && !this.RadioButtonFieldItemStyle.ForceCheckedValue)
                    {
                        // The row whose client ID matches the edit is checked and keeps the edit's
                        // OriginalState. Every other row is unchecked.
                        if (d.FieldClientID == this.FieldClientID)
                        {
                            // Find already filtered on "checked", so this is always true.
                            fieldArgs.Checked = (d.DirtyState == "checked" ? true : false);
                            // Set original state equal to all other radio buttons so we take action on the dirty field only
                            dirtyField.OriginalState = d.OriginalState;
                        }
                        else
                        {
                            fieldArgs.Checked = false;
                            // Set original state to be opposite of the current dirty state 
                            dirtyField.OriginalState = "unchecked";
                        }
                    }
                    else
                    {
                        // Set checked
                        fieldArgs.Checked = this.RadioButtonFieldItemStyle.Checked;

                        // ForceCheckedValue makes the fixed Checked value win over the bound
                        // field.
                        if (!string.IsNullOrEmpty(this.RadioButtonFieldItemStyle.CheckedBoundField) && !this.RadioButtonFieldItemStyle.ForceCheckedValue)
                        {
                            fieldArgs.Checked = (bool)DataBinder.Eval(e.Row.DataItem, this.RadioButtonFieldItemStyle.CheckedBoundField);
                        }
                        // Set dirty field to the initial state based on the checked properties
                        dirtyField.OriginalState = (fieldArgs.Checked ? "checked" : "unchecked");
                    }

                    // Only one radio button may be checked, so uncheck the ones bound before
                    if (fieldArgs.Checked)
                    {
                        // Runs before this row is added to the list, so it never unchecks itself.
                        // A later checked row unchecks this one, so the last checked row wins. For
                        // example, if rows 1 and 3 both bind true, only row 3 ends checked.
                        this.UncheckFields();
                    }

                    // Set the other fieldargs information
                    fieldArgs.GridViewRow = e.Row;
                    fieldArgs.FieldClientID = dirtyField.FieldClientID;
                    fieldArgs.FieldName = this.FieldName;
                    // Serialized only after OriginalState is set in every branch above.
                    fieldArgs.FieldValue = dirtyField.Serilaize();
                    fieldArgs.ToolTip = this.RadioButtonFieldItemStyle.ToolTip;

                    // Set template values post Binding
                    ((IGridViewDataControlField)this.Template).RowDataBound(fieldArgs);

                    // Keep the data of the radio button cells so they can be updated later
                    GridViewRadioButtonCellData radioButtonCell = new GridViewRadioButtonCellData();
                    // Stored after RowDataBound so that UncheckFields can bind this cell again
                    // later.
                    radioButtonCell.Template = this.Template;
                    radioButtonCell.FieldArgs = fieldArgs;
                    this.RadioButtonCellsData.Add(radioButtonCell);

                    break;
            }
        }

        /// <summary>
        /// Creates new radio button field, required to register new column type with Grid View Control.
        /// </summary>
        /// <returns></returns>
        protected override DataControlField CreateField()
        {
            // DataControlField.CloneField calls this. The copy starts with an empty cell list and
            // its column style not yet bound.
            return new RadioButtonField();
        }

        /// <summary>
        /// Creates only the style objects that the markup left unset. Row binding dereferences all
        /// three without null checks.
        /// </summary>
        protected override void GridViewDataControlField_InitializeDefaultStyles()
        {
            if (this.RadioButtonFieldHeaderStyle == null)
            {
                this.RadioButtonFieldHeaderStyle = new GridViewRadioButtonFieldHeaderStyle();
            }
            if (this.RadioButtonFieldItemStyle == null)
            {
                this.RadioButtonFieldItemStyle = new GridViewRadioButtonFieldItemStyle();
            }
            if (this.RadioButtonFieldColumnStyle == null)
            {
                this.RadioButtonFieldColumnStyle = new GridViewRadioButtonFieldColumnStyle();
            }
        }
    }
}
