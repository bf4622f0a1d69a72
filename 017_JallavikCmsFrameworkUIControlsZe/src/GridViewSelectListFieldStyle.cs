using System;
using System.Web.UI.WebControls;
using System.ComponentModel;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Defines the style of an ZenteTo.Widgets.GridView SelectListField Header.
    /// </summary>
    /// <seealso cref="Jallavik.Cms.Framework.UI.Controls.ZenteTo.GridViewSelectListField"/>
    [ToolboxItem(false)]
    [ParseChildren(true)]
    public class GridViewSelectListFieldHeaderStyle : GridViewStyleDataBinding
    {
        /// <summary>
        /// Gets or sets the header text.
        /// </summary>
        /// <value>The header text.</value>
        [Category("ZenteTo")]
        public String HeaderText { get; set; }
    }
    
    /// <summary>
    /// Defines the style of an ZenteTo.Widgets.GridView SelectListField ItemStyle.
    /// </summary>
    /// <remarks>
    /// The Dirty flag cannot be set by the developer. It is determined internally
    /// by widget code only.
    /// </remarks>
    /// <seealso cref="Jallavik.Cms.Framework.UI.Controls.ZenteTo.GridViewSelectListField"/>
    [ToolboxItem(false)]
    [ParseChildren(true)]
    public class GridViewSelectListFieldItemStyle : GridViewStyleDataBinding
    {
        /// <summary>
        /// DefaultValue(true) only informs designers and serialization and never assigns a value.
        /// Without these assignments, Enabled and Visible would start false.
        /// </summary>
        public GridViewSelectListFieldItemStyle()
            : base()
        {
            Enabled = true;
            Visible = true;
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
        /// <value><c>true</c> if [data selected]; otherwise, <c>false</c>.</value>
        [Category("ZenteTo")]
        public String SelectedOptionValueBoundField { get; set; }

        /// <summary>
        /// Defines the selected option of this object as a literal.
        /// </summary>
        /// <value><c>true</c> if [selected option value]; otherwise, <c>false</c>.</value>
        [Category("ZenteTo")]
        public String SelectedOptionValue { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="GridViewSelectListFieldItemStyle"/> is enabled.
        /// </summary>
        /// <value><c>true</c> if enabled; otherwise, <c>false</c>.</value>
        [Category("ZenteTo")]
        [DefaultValue(true)]
        public Boolean Enabled { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="GridViewSelectListFieldItemStyle"/> is visible.
        /// </summary>
        /// <value><c>true</c> if visible; otherwise, <c>false</c>.</value>
        [Category("ZenteTo")]
        [DefaultValue(true)]
        public Boolean Visible { get; set; }

        ///<summary>
        /// Defines the tooltip for the ZenteTo SelectListField.
        /// </summary>
        [Category("ZenteTo")]
        public String ToolTip { get; set; }
    }

    /// <summary>
    /// Defines the style of an ZenteTo.Widgets.GridView SelectListField Column.
    /// </summary>
    /// <seealso cref="Jallavik.Cms.Framework.UI.Controls.ZenteTo.GridViewSelectListField"/>
    [ToolboxItem(false)]
    [ParseChildren(true)]
    public class GridViewSelectListFieldColumnStyle : GridViewStyle
    {
       /// <summary>
        ///  Get or sets the width of a the ZenteTo SelectListField.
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
    /// Defines the style of an ZenteTo.Widgets.GridView SelectListField.
    /// </summary>
    /// <seealso cref="Jallavik.Cms.Framework.UI.Controls.ZenteTo.GridViewSelectListField"/>
    [ToolboxItem(false)]
    [ParseChildren(true)]
    public class GridViewSelectListStyle : GridViewStyleDataBinding
    {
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
        /// <value><c>true</c> if [data selected]; otherwise, <c>false</c>.</value>
        [Category("ZenteTo")]
        public String SelectedBoundField { get; set; }

        ///<summary>
        /// Gets or sets whether the select list is dirty or not.
        ///</summary>
        ///<seealso cref="System.Web.UI.WebControls.GridViewRowEventArgs"/>
        ///<seealso cref="Jallavik.Cms.Framework.UI.Controls.ZenteTo.GridViewStyle"/>
        [Category("ZenteTo")]
        public Boolean Dirty { get; set; }

        /// <summary>
        /// Nothing assigns Size, so it is 0 unless markup sets it. This class has no constructor,
        /// so Enabled and Visible below also start false despite their DefaultValue(true).
        /// </summary>
        [Category("ZenteTo")]
        public Int32 Size { get; set; }

        /// <summary>
        /// Defines whether this object is enabled or not (ie. Disabled HTML attribute)
        /// </summary>
        /// <seealso cref="System.Web.UI.WebControls.GridViewRowEventArgs"/>
        /// <seealso cref="Jallavik.Cms.Framework.UI.Controls.ZenteTo.GridViewStyle"/>
        [Category("ZenteTo")]
        [DefaultValue(true)]
        public Boolean Enabled { get; set; }

        ///<summary>
        /// Defines whether this object is visible or not (ie. CSS class visibility)
        ///</summary>
        ///<seealso cref="System.Web.UI.WebControls.GridViewRowEventArgs"/>
        ///<seealso cref="Jallavik.Cms.Framework.UI.Controls.ZenteTo.GridViewStyle"/>
        [Category("ZenteTo")]
        [DefaultValue(true)]
        public Boolean Visible { get; set; }
    }
}
