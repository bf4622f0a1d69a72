using System;
using System.ComponentModel;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Settings that apply to the whole column. An unset Width stays Unit.Empty.
    /// </summary>
    [ToolboxItem(false)]
    [ParseChildren(true)]
    public class GridViewCheckBoxFieldColumnStyle : GridViewStyle
    {
        /// <summary>
        /// The column is visible unless markup turns it off.
        /// </summary>
        public GridViewCheckBoxFieldColumnStyle()
            : base()
        {
            this.Visible = true;
        }

        /// <summary>
        /// Set or retrieves the value the control width.
        /// </summary>
        [Category("ZenteTo")]
        public Unit Width { get; set; }
        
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
