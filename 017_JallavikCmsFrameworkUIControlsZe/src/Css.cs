using System.Linq;
using System.Web.UI;
using System.Drawing;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// A CSS control that registers css from an external URL.
    /// </summary>
	[ToolboxBitmap(typeof(Css), "Resources.Jallavik.bmp")]
	[ToolboxData("<{0}:Css runat=server></{0}:Css>")]
    public class Css : Widgets.CssBase
    {
        /// <summary>
        /// All behaviour comes from CssBase; this type only adds toolbox attributes.
        /// </summary>
        public Css()
        {
        }
    }
}
