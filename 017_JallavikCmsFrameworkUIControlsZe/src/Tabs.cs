/*
 * Wraps Widgets.TabsBase as a toolbox control whose markup children parse as Tab items, with
 * design-time rendering through ZenteToControlDesigner.
 */
using System.ComponentModel;
using System.Web.UI;
using System.Drawing;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	[ToolboxBitmap(typeof(Tabs), "Resources.Jallavik.bmp")]
	[ToolboxData("<{0}:Tabs runat=server></{0}:Tabs>")]
	[ParseChildren(typeof(Tab))]
	[Designer(typeof(ZenteToControlDesigner))]
    public class Tabs : Widgets.TabsBase
    {
        public Tabs()
        {
        }
    }
}
