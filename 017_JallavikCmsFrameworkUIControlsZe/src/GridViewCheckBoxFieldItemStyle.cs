using System;
using System.ComponentModel;
using System.Web;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Per-row checkbox settings. Each *BoundField property names a data item field whose Boolean
    /// value overrides the matching fixed property.
    /// </summary>
    [ToolboxItem(false)]
    [ParseChildren(true)]
    public class GridViewCheckBoxFieldItemStyle : GridViewStyleDataBinding
    {
        /// <summary>
        /// Enabled and Visible start true. Checked is not set here, so it starts false.
        /// </summary>
        public GridViewCheckBoxFieldItemStyle()
            : base()
        {
            this.Enabled = true;
            this.Visible = true;
        }

        /// <summary>
        /// If bound, expects Boolean.
        /// </summary>
        /// <remarks>
        /// If set, the control state will reflect the value of the data item.
        /// The value in this field should be TRUE if the control is enabled and false if the control is disabled.
        /// </remarks>
        [Category("ZenteTo")]
        public string EnabledBoundField { get; set; }

        /// <summary>
        /// If bound, expects Boolean.
        /// </summary>
        /// <remarks>
        /// If set, the control state will reflect the value of the data item.
        /// The value in this field should be TRUE if the control is visible, and false if it is not.
        /// </remarks>
        [Category("ZenteTo")]
        public string VisibleBoundField { get; set; }

        /// <summary>
        /// If bound, expects Boolean.
        /// </summary>
        /// <remarks>
        /// If set, the control state will reflect the value of the data item.
        /// The value in this field should be TRUE if the control is checked, and false if it is not.
        /// </remarks>
        [Category("ZenteTo")]
        public string CheckedBoundField { get; set; }

        /// <summary>
        /// Sets or retrieves the value whether control is checked by default.
        /// </summary>
        /// <remarks>
        /// If bound, expects Boolean.
        /// </remarks>
        [Category("ZenteTo")]
        [DefaultValue(false)]
        public bool Checked { get; set; }

        /// <summary>
        /// Sets or retrieves the value whether control is enabled.
        /// </summary>
        /// <remarks>
        /// Default value is true.  If bound, expects Boolean.
        /// </remarks>
        [Category("ZenteTo")]
        [DefaultValue(true)]
        public bool Enabled { get; set; }

        /// <summary>
        /// The ToolTip is a piece of text displayed for the HTML tooltip.
        /// </summary>
        [Category("ZenteTo")]
        public string ToolTip { get; set; }

        /// <summary>
        /// Set or retrieves the value that let us know if control is visible.
        /// </summary>
        /// <remarks>
        /// Default value is true.  If bound, expects Boolean.
        /// </remarks>
        [Category("ZenteTo")]
        [DefaultValue(true)]
        public bool Visible { get; set; }
    }
}
