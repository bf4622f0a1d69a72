using System.Drawing;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	/// <summary>
	/// A JavaScript Block is a control that provides a block where you can enter script and have it be applied
	/// to the page.
	/// </summary>
	[ToolboxBitmap(typeof(JavaScriptBlock), "Resources.Jallavik.bmp")]
	[ToolboxData("<{0}:JavaScriptBlock runat=server></{0}:JavaScriptBlock>")]
    public class JavaScriptBlock : Widgets.JavaScriptBlockBase
    {
        /// <summary>
        /// All behaviour comes from JavaScriptBlockBase; this type only adds toolbox attributes for
        /// markup use.
        /// </summary>
        public JavaScriptBlock()
        {
        }
    }
}
