using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.ComponentModel;
using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Grid column that renders a select list in each data row from the
    /// GridViewSelectListField.ascx template. It records each row's original and current selection
    /// in a dirty field.
    /// </summary>
    [ToolboxItem(false)]
    [Browsable(false)]
    [ParseChildren(true)]
    [Designer(typeof(ZenteToControlDesigner))]

    /// <summary>
    /// Creates a field to support dirtyable HTML select list.  Default database control field is casted to a <see cref="System.Web.UI.WebControls.TemplateField"/>
    /// </summary>
    public class SelectListField : GridViewDataControlField        
    {        
        /// <summary>
        /// Set once the column style is bound, so width and visibility are taken only from the
        /// first row bound by this instance.
        /// </summary>
        private bool isColumnStyleDataBound;        
        private const string OriginalStateValue = "originalUnselected";   
        private const string DirtyStateValue = "selectionOccured";
        /// <summary>
        /// Holds the template and arguments of each bound data row. Entries are only ever added.
        /// </summary>
        private List<GridViewSelectListData> SelectDataList { get; set; }

        [Category("ZenteTo")]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public GridViewSelectListFieldHeaderStyle SelectListFieldHeaderStyle { get; set; }

        [Category("ZenteTo")]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public GridViewSelectListFieldItemStyle SelectListFieldItemStyle { get; set; }

        [Category("ZenteTo")]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public GridViewSelectListFieldColumnStyle SelectListFieldColumnStyle { get; set; }


        /// <summary>
        /// Gets or sets the options to be displayed in the SelectList
        /// </summary>
        /// <value>
        /// <see cref="GridViewSelectListOptionData"/>
        /// </value>
        [Category("ZenteTo")]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public GridViewSelectListOptionData Options { get; set; }


        /// <summary>
        /// <para>Event occurs when the selectedIndex changes.</para>
        /// <para>When SelectListField.AutoPostBack = false, user code will not have access to this 
        /// event handler in a postback, however the value is stored in the specified 
        /// GridViewDirtyField so the client can realize the dirty state of this object with each roundtrip.  
        /// Therefore we are checking only if the developer has implemented this event handler with some code.
        /// </para>
        /// </summary>
        /// <value>
        /// Set to trigger an Event to the GridView control if a new option is selected.
        /// </value>
        [Category("ZenteTo")]
        public event EventHandler<GridViewSelectListFieldIndexChangedEventArgs> SelectListFieldIndexChanged;

        /// <summary>
        /// Sets the default options
        /// </summary>
        public SelectListField()
        {
            this.isColumnStyleDataBound = false; //Setting this here so that if simply calling DataBind() on the parent works       
            this.SelectDataList = new List<GridViewSelectListData>();
        }

        /// <summary>
        /// The owning control is passed as the sender. Nothing happens when no handler is attached.
        /// </summary>
        internal void RaiseZenteToSelectListFieldIndexChanged(GridViewSelectListFieldIndexChangedEventArgs e)
        {
            if (SelectListFieldIndexChanged != null)
                SelectListFieldIndexChanged(this.Control, e);
        }
        
        /// <summary>
        /// Styles and options are bound here, after row data exists, so their values do not come
        /// from view state.
        /// </summary>
        protected override void GridView_AfterRowDataBound(GridViewRowEventArgs e, List<string> fieldIds, Dictionary<string, string> fieldValues, Dictionary<string, string> valueFields)
        {
            //Wait until data is bound before acting on these.  We don't want to get the values from the viewstate.            
            if (!this.isColumnStyleDataBound)
            {
                this.SelectListFieldColumnStyle.DataBind();

                // The column width is copied to both header and item styles so the two line up.
                Unit columnWidth = this.SelectListFieldColumnStyle.Width;
                this.HeaderStyle.Width = columnWidth;
                this.ItemStyle.Width = columnWidth;
                base.Visible = this.SelectListFieldColumnStyle.Visible;
                this.isColumnStyleDataBound = true;
            }

            //For whatever reason, this gets called 3 times during a Postback.  This has thrown a wrench in a 
            //simple transacted DataBind strategy. 
            //This creates the opportunity to dirty check the data and rebuild based on the dirty state after a Postback 

            switch (e.Row.RowType)
            {
                // The header id is built from the grid's client id and the column ID. For example,
                // grid "gv" and column "status" give
                // "zenteto-gridview-gv-column-status-header-selectListfield". AutoPostBack is on
                // only when a SelectListFieldIndexChanged handler is attached.
                case DataControlRowType.Header:
                    SelectListFieldHeaderStyle.DataBind();
                    SelectListFieldHeaderStyle.RaiseZenteToDataBinding(e);

                    (this.Template as IGridViewDataControlField).HeaderFieldId = "zenteto-gridview-" + GetGridView(this.Control).ClientID + "-column-"+this.ID+ "-header-selectListfield";
                    (this.Template as IGridViewDataControlField).AutoPostBack = (SelectListFieldIndexChanged) != null;
                    (this.Template as IGridViewDataControlField).ColumnId = this.ID;
                    (this.Template as IGridViewDataControlField).HeaderFieldToolTip = String.Empty;
                    (this.Template as IGridViewDataControlField).HeaderFieldVisible = false;
                    (this.Template as IGridViewDataControlField).HeaderFieldEnabled = false;                    
                    // Header text must come from SelectListFieldHeaderStyle; a HeaderText set on
                    // the field throws during header binding.
                    if (!String.IsNullOrEmpty(this.HeaderText))
                        throw new ArgumentException("HeaderText property is not supported on SelectListField.  User <SelectListFieldHeaderStyle HeaderText=''> property instead.");
                    (this.Template as IGridViewDataControlField).HeaderText = SelectListFieldHeaderStyle.HeaderText;
                    (this.Template as IGridViewDataControlField).SetDirtyFields(this.DirtyFields, this.DirtyFieldsName);

                    break;
                case DataControlRowType.DataRow:
                    this.SelectListFieldItemStyle.DataBind();
                    this.SelectListFieldItemStyle.RaiseZenteToDataBinding(e);

                    GridViewSelectListFieldEventArgs args = new GridViewSelectListFieldEventArgs();

                    args.Enabled = SelectListFieldItemStyle.Enabled;
                    // A bound field name overrides the static Enabled. The row value must be a
                    // bool or the cast throws.
                    if (!String.IsNullOrEmpty(SelectListFieldItemStyle.EnabledBoundField))
                        args.Enabled = (bool)DataBinder.Eval(e.Row.DataItem, SelectListFieldItemStyle.EnabledBoundField);
                         
                    GridViewDirtyField dirtyField = new GridViewDirtyField();
                    dirtyField.FieldClientID = this.FieldClientID;
                    dirtyField.KeyFields = fieldValues;
                    dirtyField.ValueFields = valueFields;

                    this.Options.DataBind();

                    // The options are read per row from the data item through Options.DataField.
                    args.Options = DataBinder.Eval(e.Row.DataItem, this.Options.DataField);
                    args.OptionTextDataField = this.Options.OptionTextDataField;
                    args.OptionValueDataField = this.Options.OptionValueDataField;
                    // A bound field name overrides the static selected value. The row value must
                    // be a string or the cast throws.
                    if (!String.IsNullOrEmpty(SelectListFieldItemStyle.SelectedOptionValueBoundField))
                        args.SelectedOptionValue = (string)DataBinder.Eval(e.Row.DataItem, SelectListFieldItemStyle.SelectedOptionValueBoundField);
                    else
                        args.SelectedOptionValue = SelectListFieldItemStyle.SelectedOptionValue;

                    // The original state is the value from data or style, taken before any
                    // retained dirty state is applied.
                    dirtyField.OriginalState = args.SelectedOptionValue;

                    // If there partial data from a bad postback of a page with an ZenteToGridViewSelectListField, this
                    // will pull in the values to be recreated so the control can dirtycheck against them.
                    GridViewDirtyField existingDirtyField = this.DirtyFields.FirstOrDefault(
                                                            delegate(GridViewDirtyField dirtyField_)
                                                            { return dirtyField_.FieldClientID == this.FieldClientID; });
                    // A dirty field already held for this client id wins. Its state becomes both
                    // the dirty state and the selected value, so the user's choice survives
                    // rebinding.
                    if (existingDirtyField != null)
                        dirtyField.DirtyState = args.SelectedOptionValue = existingDirtyField.DirtyState;


                    args.GridViewRow = e.Row;
                    args.FieldClientID = dirtyField.FieldClientID;
                    args.FieldName = base.FieldName;
                    // The serialized dirty field is the value the template renders for this row.
                    args.FieldValue = dirtyField.Serilaize();
                    (Template as IGridViewDataControlField).RowDataBound(args);


                    GridViewSelectListData selectData = new GridViewSelectListData();
                    selectData.Template = this.Template;
                    selectData.FieldArgs = args;
                    this.SelectDataList.Add(selectData);
                    break;
            }
        }

        /// <summary>
        /// Path of the user control that renders the header and each row.
        /// </summary>
        protected override string TemplatePath
        {
            get { return "/ZenteTo/GridViewSelectListField.ascx"; }
        }

        protected override DataControlField CreateField()
        {
            // Returns a new field of the same type, as DataControlField requires when the field is
            // cloned.
            return new SelectListField();
        }

        /// <summary>
        /// Fills in any style or option object not given in markup, so the binding code can use
        /// them without null checks.
        /// </summary>
        protected override void GridViewDataControlField_InitializeDefaultStyles()
        {
            // Called from base OnInit
            if (SelectListFieldItemStyle == null)
                SelectListFieldItemStyle = new GridViewSelectListFieldItemStyle();

            if (SelectListFieldColumnStyle == null)
                SelectListFieldColumnStyle = new GridViewSelectListFieldColumnStyle();

            if (SelectListFieldHeaderStyle == null)
                SelectListFieldHeaderStyle = new GridViewSelectListFieldHeaderStyle();

            if (this.SelectDataList == null)
                this.SelectDataList = new List<GridViewSelectListData>();

            if (this.Options == null)
                this.Options = new GridViewSelectListOptionData();
        }




    }
}
