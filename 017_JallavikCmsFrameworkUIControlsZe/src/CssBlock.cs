using System.Drawing;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	/// <summary>
	/// A CSS Block is a user control that basically just provides a block where you can enter CSS and have it be applied
	/// to the page in a consisten manner across CMS 400 pages.
	/// </summary>
	[ToolboxBitmap(typeof(CssBlock), "Resources.Jallavik.bmp")]
	[ToolboxData("<{0}:CssBlock runat=server></{0}:CssBlock>")]
    public class CssBlock : Widgets.CssBlockBase
    {
        /// <summary>
        /// All behaviour comes from CssBlockBase; this type only supplies toolbox registration.
        /// </summary>
        public CssBlock()
        {
            
        }
    }
}
