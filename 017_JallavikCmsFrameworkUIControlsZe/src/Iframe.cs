/*
 * Exposes IframeBase as a toolbox-ready server control that adds no members, only designer, markup
 * and icon attributes.
 */
using System.ComponentModel;
using System.Drawing.Design;
using System.Web.UI;
using System.Web.UI.WebControls.WebParts;
using System.Drawing;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// The icon is loaded as an embedded resource from the assembly that holds the Iframe type.
    /// </summary>
    [ToolboxBitmap(typeof(Iframe), "Resources.Jallavik.bmp")]
    [ToolboxData("<{0}:Iframe runat=server></{0}:Iframe>")]
    [Designer(typeof(ZenteToControlDesigner))]
    public class Iframe : IframeBase
    {
    }
}
