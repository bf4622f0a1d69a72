using System;
using System.ComponentModel;
using System.Web;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Header settings for a checkbox column: the header checkbox state, its tooltip, and where the
    /// header text sits.
    /// </summary>
    [ToolboxItem(false)]
    [ParseChildren(true)]
    public class GridViewCheckBoxFieldHeaderStyle : GridViewStyleDataBinding
    {
        /// <summary>
        /// Where the header text is placed relative to the header checkbox.
        /// </summary>
        public enum HeaderTextStyle
        {
            BeforeCheckBox,
            AfterCheckBox
        }

        /// <summary>
        /// The header checkbox starts visible, enabled and unchecked, with the text after the
        /// checkbox.
        /// </summary>
        public GridViewCheckBoxFieldHeaderStyle()
            : base()
        {
            this.HeaderCheckBoxVisible = true;
            this.HeaderCheckBoxEnabled = true;
            this.HeaderCheckBoxChecked = false;
            this.HeaderTextPosition = HeaderTextStyle.AfterCheckBox;
        }

        /// <summary>
        /// Set or retrieves the value that let us know if control is visible.
        /// </summary>
        /// <remarks>Default value is true.  If bound, expects Boolean.</remarks>
        [Category("ZenteTo")]
        [DefaultValue(true)]
        public bool HeaderCheckBoxVisible { get; set; }

        /// <summary>
        /// Sets or retrieves the value whether control is enabled.
        /// </summary>
        /// <remarks>
        /// Default value is true.  If bound, expects Boolean.
        /// </remarks>
        [Category("ZenteTo")]
        [DefaultValue(true)]
        public bool HeaderCheckBoxEnabled { get; set; }

        /// <summary>
        /// The ToolTip is a piece of text displayed for the HTML tooltip.
        /// </summary>
        [Category("ZenteTo")]
        public string HeaderCheckBoxToolTip { get; set; }

        /// <summary>
        /// Sets or retrieves the value whether control is checked by default.
        /// </summary>
        /// <remarks>
        /// Default value is false.  If bound, expects Boolean.
        /// </remarks>
        [Category("ZenteTo")]
        [DefaultValue(false)]
        public bool HeaderCheckBoxChecked { get; set; }

        /// <summary>
        /// The primary text that is to be associated with this column.
        /// </summary>
        [Category("ZenteTo")]
        public string HeaderText { get; set; }

        /// <summary>
        /// Sets or retrieve the relative position of the header text to the header checkbox
        /// </summary>
        [Category("ZenteTo")]
        [DefaultValue("BeforeCheckBox")]
        public HeaderTextStyle HeaderTextPosition { get; set; }
    }
}
