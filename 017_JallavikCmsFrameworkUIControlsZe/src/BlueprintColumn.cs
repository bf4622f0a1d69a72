/*
 * Exposes the blueprint column widget as a toolbox control with the ZenteTo designer, which turns
 * off resizing. All behaviour comes from BlueprintColumnBase.
 */
using System.Drawing;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
using Jallavik.Cms.Interfaces.Context;
using System.ComponentModel;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	[ToolboxBitmap(typeof(BlueprintColumn), "Resources.Jallavik.bmp")]
	[ToolboxData("<{0}:BlueprintColumn runat=server></{0}:BlueprintColumn>")]
	[Designer(typeof(ZenteToControlDesigner))]
	public class BlueprintColumn : Widgets.BlueprintColumnBase
	{
		public BlueprintColumn()
		{
		}
	}
}
