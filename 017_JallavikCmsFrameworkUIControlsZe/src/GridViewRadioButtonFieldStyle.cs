using System;
using System.Web.UI.WebControls;
using System.ComponentModel;
using System.Web.UI;
using Widgets =Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Defines the default style of an ZenteTo RadioButtonField Header.
    /// </summary>
    /// <seealso cref="Jallavik.Cms.Framework.UI.Controls.ZenteTo.GridViewRadioButtonField"/>
    [ToolboxItem(false)]
    [ParseChildren(true)]
    public class GridViewRadioButtonFieldHeaderStyle : GridViewStyleDataBinding
    {
        /// <summary>
        /// Defines the style of the RadioButtonField header text.
        /// </summary>
        public enum HeaderTextStyle
        {
            /// <summary>
            /// Specifies the header text to be rendered to the left of a RadioButton.
            /// </summary>
            BeforeRadioButton,
            /// <summary>
            /// Specifies the header text to be rendered to the right of a RadioButton.
            /// </summary>
            AfterRadioButton
        }
        /// <summary>
        /// Gets or sets the header text.
        /// </summary>
        /// <value>The header text.</value>
        [Category("ZenteTo")]
        public String HeaderText { get; set; }
    }


    /// <summary>
    /// Defines the style of an ZenteTo GridViewRadioButtonField ItemStyle.
    /// </summary>
    /// <remarks>
    /// The Dirty flag cannot be set by the developer. It is determined internally
    /// by widget code only.
    /// </remarks>
    /// <seealso cref="Jallavik.Cms.Framework.UI.Controls.ZenteTo.GridViewRadioButtonField"/>
    [ToolboxItem(false)]
    [ParseChildren(true)]
    public class GridViewRadioButtonFieldItemStyle : GridViewStyleDataBinding
    {
        /// <summary>
        /// A backing field is used so the Checked setter can notice assignments made during
        /// binding.
        /// </summary>
        private bool isChecked;
        /// <summary>
        /// Gets or sets a value indicating whether to force the checked value of
        /// the item on data binding operations.
        /// In the case of this property being set to true, the value
        /// of Checked will be used, overriding the result of a bound field lookup.
        /// 
        /// This property defaults to false, and is marked internal as it will
        /// be automatically set by the widget.
        /// </summary>
        /// <value><c>true</c> if [force checked value]; otherwise, <c>false</c>.</value>
        internal Boolean ForceCheckedValue { get; set; }
        /// <summary>
        /// Constructs a new instance of ZenteTo GridViewRadioButtonFieldItemStyle.
        /// </summary>
        public GridViewRadioButtonFieldItemStyle()
            : base()
        {
            // Enabled and Visible are set true to match their DefaultValue, which assigns nothing
            // by itself.
            Enabled = true;
            Visible = true;
            // Checked starts false and unforced, so a bound field lookup decides unless a handler
            // assigns Checked.
            this.isChecked = false;
            ForceCheckedValue = false;
        }

        /// <summary>
        /// Defines whether this object is enabled or not by a bound field (ie. GridView DataSource)
        /// </summary>
        /// <value><c>true</c> if [data enabled]; otherwise, <c>false</c>.</value>
        [Category("ZenteTo")]
        public String EnabledBoundField { get; set; }

        /// <summary>
        /// Defines whether this object is visible or not by a bound field (ie. GridView DataSource)
        /// </summary>
        /// <value><c>true</c> if [data visible]; otherwise, <c>false</c>.</value>
        [Category("ZenteTo")]
        public String VisibleBoundField { get; set; }

        /// <summary>
        /// Defines whether this object is selected or not by a bound field (ie. GridView DataSource)
        /// </summary>
        /// <value><c>true</c> if [data checked]; otherwise, <c>false</c>.</value>
        [Category("ZenteTo")]
        public String CheckedBoundField { get; set; }

        /// <summary>
        /// Defines whether this object is checked or not.
        /// </summary>
        /// <value><c>true</c> if [data checked]; otherwise, <c>false</c>.</value>
        [Category("ZenteTo")]
        [DefaultValue(false)]
        public Boolean Checked
        { 
            get
            {
                return this.isChecked;
            }
            set
            {
                // Assigning Checked inside a ZenteToDataBinding handler forces that value over any
                // CheckedBoundField lookup. Assignments from markup do not force it. Nothing here
                // clears the flag, so once set it stays true for the rows bound after.
                if (this.IsOnDataBinding)
                {
                    ForceCheckedValue = true;
                }
                this.isChecked = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="GridViewRadioButtonFieldItemStyle"/> is enabled.
        /// </summary>
        /// <value><c>true</c> if enabled; otherwise, <c>false</c>.</value>
        [Category("ZenteTo")]
        [DefaultValue(true)]
        public Boolean Enabled { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="GridViewRadioButtonFieldItemStyle"/> is visible.
        /// </summary>
        /// <value><c>true</c> if visible; otherwise, <c>false</c>.</value>
        [Category("ZenteTo")]
        [DefaultValue(true)]
        public Boolean Visible { get; set; }

        ///<summary>
        /// Defines the tooltip for the ZenteTo RadioButtonField.
        /// </summary>
        [Category("ZenteTo")]
        public String ToolTip { get; set; }
    }

    /// <summary>
    /// Defines the style of an ZenteTo GridViewRadioButtonField Column.
    /// </summary>
    /// <seealso cref="Jallavik.Cms.Framework.UI.Controls.ZenteTo.GridViewRadioButtonField"/>
    [ToolboxItem(false)]
    [ParseChildren(true)]
    public class GridViewRadioButtonFieldColumnStyle : GridViewStyle
    {
        /// <summary>
        /// Constructs a new instance of ZenteTo GridViewRadioButtonFieldColumnStyle.
        /// </summary>
        public GridViewRadioButtonFieldColumnStyle()
        {
            // Without this assignment the column would start hidden, because DefaultValue(true)
            // does not assign a value.
            Visible = true;
        }
        
        /// <summary>
        ///  Get or sets the width of a the ZenteTo RadioButtonField.
        /// </summary>
        [Category("ZenteTo")]
        public Unit Width { get; set; }

        ///<summary>
        /// Defines whether this object is visible or not (ie. CSS class visibility)
        ///</summary>
        ///<seealso cref="System.Web.UI.WebControls.GridViewRowEventArgs"/>
        ///<seealso cref="Jallavik.Cms.Framework.UI.Controls.ZenteTo.GridViewStyle"/>
        [Category("ZenteTo")]
        [DefaultValue(true)]
        public Boolean Visible { get; set; }

    }

    /// <summary>
    /// The EventArgs for the RadioButtonField EktroUI.Control.GridView.
    /// </summary>
    /// <seealso cref="Jallavik.Cms.Framework.UI.Controls.ZenteTo.GridViewRadioButtonField"/>
    /// <seealso cref="Jallavik.Cms.Framework.UI.Controls.ZenteTo.ZenteToGridView"/>
    public class GridViewRadioButtonFieldEventArgs : GridViewDataControlFieldEventArgs
    {
        /// <summary>
        /// Defines whether or not the field is visible.
        /// </summary>
        public Boolean RadioButtonVisible { get; set; }

        /// <summary>
        /// Defines whether or not the field is checked.
        /// </summary>
        public Boolean Checked { get; set; }
    }
}
