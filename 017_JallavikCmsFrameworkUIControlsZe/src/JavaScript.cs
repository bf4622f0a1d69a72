using System.Drawing;
using System.Linq;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// A JavaScript control that registers script from an external URL.
    /// </summary>
	[ToolboxBitmap(typeof(JavaScript), "Resources.Jallavik.bmp")]
	[ToolboxData("<{0}:JavaScript runat=server></{0}:JavaScript>")]
    public class JavaScript : Widgets.JavaScriptBase
    {
        /// <summary>
        /// All behaviour comes from JavaScriptBase; this type only adds toolbox attributes.
        /// </summary>
        public JavaScript()
        {
            
        }
    }
}
