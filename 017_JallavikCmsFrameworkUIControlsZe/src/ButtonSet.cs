/*
 * Exposes the button set widget as a toolbox control. Because of ParseChildren(typeof(Button)),
 * nested markup is parsed as Button children, and those buttons report IsButtonSet as true. The
 * ZenteTo designer stops it from being resized.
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
	/// <summary>
	/// Draws a rich assortment of buttons
	/// </summary>
	[ToolboxBitmap(typeof(ButtonSet), "Resources.Jallavik.bmp")]
	[ToolboxData("<{0}:ButtonSet runat=server></{0}:ButtonSet>")]
	[ParseChildren(typeof(Button))]
	[Designer(typeof(ZenteToControlDesigner))]
	public class ButtonSet : Widgets.ButtonSetBase
	{
		public ButtonSet() 
		{
		}
	}
}
