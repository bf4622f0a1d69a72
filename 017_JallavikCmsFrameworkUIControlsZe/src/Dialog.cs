/*
 * Wraps Widgets.DialogBase as a toolbox control; its runtime behaviour is inherited, while the
 * Designer attribute routes design-time rendering through ZenteToControlDesigner.
 */
using System.ComponentModel;
using System.Web.UI;
using System.Drawing;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	/// <summary>
	/// A Dialog object
	/// </summary>
	[ToolboxBitmap(typeof(Dialog), "Resources.Jallavik.bmp")]
	[ToolboxData("<{0}:Dialog runat=server></{0}:Dialog>")]
    [Designer(typeof(ZenteToControlDesigner))]
    public class Dialog : Widgets.DialogBase
    {
        public Dialog()
        {
        }
    }
}
