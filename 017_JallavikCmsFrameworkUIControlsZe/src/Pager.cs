/*
 * Wraps Widgets.PagerBase as a toolbox control; its runtime behaviour is inherited from the base
 * class.
 */
using System.Drawing;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    [ToolboxBitmap(typeof(Page), "Resources.Jallavik.bmp")]
    [ToolboxData("<{0}:Pager runat=server></{0}:Pager>")]
	public class Pager : Widgets.PagerBase
	{
        public Pager()
		{
		}
	}
}
