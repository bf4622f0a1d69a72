using System;
using System.Collections.Generic;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.ComponentModel;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// The ZenteTo CheckBoxField extends the standard GridViewDataControlField by adding a checkbox
    /// within a GridView. Binding is supported and dirty states are recorded for the check
    /// boxes. 
    /// </summary>
    /// <example>
    /// <code source="CS/Framework/UI/Controls/ZenteTo/ZenteToPanel/GridView/CS_ZenteToGridView_CheckboxField.aspx" region="ZenteToGridViewCheckBoxFieldCS" lang="cs" runat="client" title="CheckBoxField configuration example"></code>
    /// <code source="VB/Framework/UI/Controls/ZenteTo/ZenteToPanel/GridView/VB_ZenteToGridView_CheckboxField.aspx" region="ZenteToGridViewCheckBoxFieldVB" lang="vbnet" runat="client" title="CheckBoxField configuration example"></code>
    /// </example>
    [Browsable(false)]
    [ToolboxItem(false)]
    [ParseChildren(true)]
    [Designer(typeof(ZenteToControlDesigner))]
    public class CheckBoxField : GridViewDataControlField 
    {
        /// <summary>
        /// Set once the column style has been applied. Nothing here resets it, so the column style
        /// is read only once per field instance.
        /// </summary>
        private bool isColumnStyleDataBound;

        /// <summary>
        /// Constructs a new instance of the EktonUI CheckBoxField.
        /// </summary>
        public CheckBoxField()
        {
            // Starts false so that the first row bound, of any row type, applies the column style.
            this.isColumnStyleDataBound = false;
        }

        /// <summary>
        /// The physical path to the CheckBoxField view.
        /// </summary>
        protected override string TemplatePath
        {
            get
            {
                return "/ZenteTo/GridViewCheckBoxField.ascx";
            }
        }

        /// <summary>
        /// The GridViewCheckBoxFieldHeaderStyle defines the style of 
        /// an ZenteTo.Widgets.GridView CheckBoxField Header.
        /// </summary>
        /// <example>
        /// <code source="CS/Framework/UI/Controls/ZenteTo/ZenteToPanel/GridView/CS_ZenteToGridView_CheckboxField.aspx" region="ZenteToGridViewCheckBoxFieldCS" lang="cs" runat="client" title="CheckBoxField HeaderStyle configuration example"></code>
        /// <code source="VB/Framework/UI/Controls/ZenteTo/ZenteToPanel/GridView/VB_ZenteToGridView_CheckboxField.aspx" region="ZenteToGridViewCheckBoxFieldVB" lang="vbnet" runat="client" title="CheckBoxField HeaderStyle configuration example"></code>
        /// </example>
        [Category("ZenteTo")]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public GridViewCheckBoxFieldHeaderStyle CheckBoxFieldHeaderStyle { get; set; }

        /// <summary>
        /// The GridViewCheckBoxFieldItemStyle defines the style of 
        /// an ZenteTo.Widgets.GridView CheckBoxField ItemStyle.
        /// </summary>
        /// <example>
        /// <code source="CS/Framework/UI/Controls/ZenteTo/ZenteToPanel/GridView/CS_ZenteToGridView_CheckboxField.aspx" region="ZenteToGridViewCheckBoxFieldCS" lang="cs" runat="client" title="CheckBoxField ItemStyle configuration example"></code>
        /// <code source="VB/Framework/UI/Controls/ZenteTo/ZenteToPanel/GridView/VB_ZenteToGridView_CheckboxField.aspx" region="ZenteToGridViewCheckBoxFieldVB" lang="vbnet" runat="client" title="CheckBoxField ItemStyle configuration example"></code>
        /// </example>
        [Category("ZenteTo")]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public GridViewCheckBoxFieldItemStyle CheckBoxFieldItemStyle { get; set; }

        /// <summary>
        /// The GridViewCheckBoxFieldColumnStyle defines the style of 
        /// an ZenteTo.Widgets.GridView CheckBoxField Column
        /// </summary>
        /// <example>
        /// <code source="CS/Framework/UI/Controls/ZenteTo/ZenteToPanel/GridView/CS_ZenteToGridView_CheckboxField.aspx" region="ZenteToGridViewCheckBoxFieldCS" lang="cs" runat="client" title="CheckBoxField ColumnStyle configuration example"></code>
        /// <code source="VB/Framework/UI/Controls/ZenteTo/ZenteToPanel/GridView/VB_ZenteToGridView_CheckboxField.aspx" region="ZenteToGridViewCheckBoxFieldVB" lang="vbnet" runat="client" title="CheckBoxField ColumnStyle configuration example"></code>
        /// </example>
        [Category("ZenteTo")]
        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public GridViewCheckBoxFieldColumnStyle CheckBoxFieldColumnStyle { get; set; }

        /// <summary>
        /// Subscribing to this event also turns on postback for the checkboxes, because the header
        /// row sets AutoPostBack only when a handler is attached.
        /// </summary>
        [Category("ZenteTo")]
        public event EventHandler<GridViewCheckedChangedEventArgs> CheckedChanged;

        /// <summary>
        /// Does nothing when no handler is attached. The sender is this.Control, not this field.
        /// </summary>
        internal void RaiseZenteToCheckedChanged(GridViewCheckedChangedEventArgs e)
        {
            if (this.CheckedChanged != null)
            {
                this.CheckedChanged(this.Control, e);
            }
        }

        /// <summary>
        /// Runs once per grid row after binding. The header row configures the shared template, and
        /// each data row works out that row's checkbox state and dirty-field record.
        /// </summary>
        protected override void GridView_AfterRowDataBound(GridViewRowEventArgs e, List<String> fieldIds, Dictionary<String, String> fieldValues, Dictionary<String, String> valueFields)
        {
            if(!this.isColumnStyleDataBound) 
            {
                // Applied only on the first call. Changes made to CheckBoxFieldColumnStyle for
                // later rows therefore have no effect. The width is copied to both header and item
                // styles so the cells line up, and Visible hides the whole field.
                this.CheckBoxFieldColumnStyle.DataBind();
                this.HeaderStyle.Width = this.CheckBoxFieldColumnStyle.Width;
                this.ItemStyle.Width = this.CheckBoxFieldColumnStyle.Width;
                this.Visible = this.CheckBoxFieldColumnStyle.Visible;
                this.isColumnStyleDataBound = true;
            }

            // Set header style and raise databinding event
            if (e.Row.RowType == DataControlRowType.Header)
            {
                // The header style is bound before any of its values are copied into the template.
                this.CheckBoxFieldHeaderStyle.DataBind();
                ((IGridViewDataControlField)this.Template).AutoPostBack = (this.CheckedChanged != null);
                ((IGridViewDataControlField)this.Template).ColumnId = this.ID;
                ((IGridViewDataControlField)this.Template).HeaderFieldId = "zenteto-gridview-" + this.GetGridView(this.Control).ClientID + "-column-" + this.ID + "-header-checkboxfield";
                ((IGridViewDataControlField)this.Template).HeaderFieldToolTip = this.CheckBoxFieldHeaderStyle.HeaderCheckBoxToolTip;
                ((IGridViewDataControlField)this.Template).HeaderFieldVisible = this.CheckBoxFieldHeaderStyle.HeaderCheckBoxVisible;
                ((IGridViewDataControlField)this.Template).HeaderFieldEnabled = this.CheckBoxFieldHeaderStyle.HeaderCheckBoxEnabled;

                // A non-empty HeaderText on the field fails the first header bind. Header text is
                // taken only from CheckBoxFieldHeaderStyle.HeaderText.
                if(!String.IsNullOrEmpty(this.HeaderText))
                {
                    throw new ArgumentException("HeaderText property is not supported on CheckBoxField.  User <CheckBoxFieldHeaderStyle HeaderText=''> property instead.");
                }

                ((IGridViewDataControlField)this.Template).HeaderText = this.CheckBoxFieldHeaderStyle.HeaderText;

                ((IGridViewDataControlField)this.Template).SetDirtyFields(this.DirtyFields, this.DirtyFieldsName);

            }

            // Set item style and raise databinding event
            if (e.Row.RowType == DataControlRowType.DataRow)
            {

                // The item style is bound for every data row before it is read, so values set
                // during that binding apply to this row only.
                this.CheckBoxFieldItemStyle.DataBind();

                GridViewCheckBoxFieldEventArgs args = new GridViewCheckBoxFieldEventArgs();
                // An existing record with the same FieldClientID is reused so a posted dirty state
                // survives rebinding. Otherwise a fresh record is built from this row's key and
                // value fields.
                GridViewDirtyField df = this.DirtyFields.Find(x => x.FieldClientID == this.FieldClientID);
                if (df == null)
                {
                    df = new GridViewDirtyField();
                    df.FieldClientID = this.FieldClientID;
                    df.KeyFields = fieldValues;
                    df.ValueFields = valueFields;
                }

                // For Visible, Enabled and Checked, the literal style value is the default and a
                // named bound field overrides it. A bound value that is null, DBNull or not a bool
                // makes the cast throw.
                args.CheckboxVisible = this.CheckBoxFieldItemStyle.Visible; 
                if (!String.IsNullOrEmpty(this.CheckBoxFieldItemStyle.VisibleBoundField))
                {
                    args.CheckboxVisible = (bool)DataBinder.Eval(e.Row.DataItem, this.CheckBoxFieldItemStyle.VisibleBoundField);
                }

                args.Enabled = this.CheckBoxFieldItemStyle.Enabled;
                if (!String.IsNullOrEmpty(this.CheckBoxFieldItemStyle.EnabledBoundField))
                {
                    args.Enabled = (bool)DataBinder.Eval(e.Row.DataItem, this.CheckBoxFieldItemStyle.EnabledBoundField);
                }

                args.Checked =  this.CheckBoxFieldItemStyle.Checked;
                if (!String.IsNullOrEmpty(this.CheckBoxFieldItemStyle.CheckedBoundField))
                {
                    args.Checked = (bool)DataBinder.Eval(e.Row.DataItem, this.CheckBoxFieldItemStyle.CheckedBoundField);
                }
                
                // Recorded from the literal or bound value before any dirty override, so it always
                // reflects the source data rather than the user's change.
                df.OriginalState = (args.Checked == true ? "checked" : "unchecked");
                
                // When dirty, the recorded state wins over the bound value. Any DirtyState other
                // than "checked", including null, renders unchecked.
                if (this.IsDirty)
                {
                    args.Checked = df.DirtyState == "checked" ? true : false;

                }

                args.GridViewRow = e.Row;
                args.FieldClientID = df.FieldClientID;
                args.FieldName = this.FieldName;
                // The serialized dirty-field record travels with the checkbox so the change can be
                // matched back to this row's keys.
                args.FieldValue = df.Serilaize();
                args.ToolTip = this.CheckBoxFieldItemStyle.ToolTip;
                ((IGridViewDataControlField)this.Template).RowDataBound(args);

            }

        }

        /// <summary>
        /// Creates the field.
        /// </summary>
        /// <returns>A DataControlField.</returns>
        protected override DataControlField CreateField()
        {
            // Returns a fresh instance with default state. Style and event settings on this
            // instance are not carried over here.
            return new CheckBoxField();
        }

        /// <summary>
        /// Override default to initialize the default CheckBoxFieldHeaderStyle and the
        /// default CheckBoxFieldItemStyle.
        /// </summary>
        /// <seealso cref="Jallavik.Cms.Framework.UI.Controls.ZenteTo.GridViewCheckBoxFieldHeaderStyle"/>
        /// <seealso cref="Jallavik.Cms.Framework.UI.Controls.ZenteTo.GridViewCheckBoxFieldItemStyle"/>
        protected override void GridViewDataControlField_InitializeDefaultStyles()
        {
            // Each style is created only when markup did not supply it, so row binding can use all
            // three without null checks.
            if (this.CheckBoxFieldHeaderStyle == null)
            {
              this.CheckBoxFieldHeaderStyle = new GridViewCheckBoxFieldHeaderStyle();
            }
            if (this.CheckBoxFieldItemStyle == null)
            {
              this.CheckBoxFieldItemStyle = new GridViewCheckBoxFieldItemStyle();
            }
            if (this.CheckBoxFieldColumnStyle == null)
            {
              this.CheckBoxFieldColumnStyle = new GridViewCheckBoxFieldColumnStyle();
            }
        }
        
    }

    /// <summary>
    /// The EventArgs for the CheckBoxField EktroUI.Control.GridView.
    /// </summary>
    /// <seealso cref="Jallavik.Cms.Framework.UI.Controls.ZenteTo.CheckBoxField"/>
    /// <seealso cref="Jallavik.Cms.Framework.UI.Controls.ZenteTo.ZenteToGridView"/>
    public class GridViewCheckedChangedEventArgs : EventArgs
    {
        /// <summary>
        /// The ID associated with the column.
        /// </summary>
        public String ColumnId { get; set; }
        /// <summary>
        /// The current state of dirty fields.  This is helpful in 
        /// determining which checkboxes have been changed and the
        /// 'dirty state'.
        /// </summary>
        /// <seealso cref="Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.GridViewDirtyField"/>
        public List<GridViewDirtyField> DirtyFields { get; set; }
    }
}
