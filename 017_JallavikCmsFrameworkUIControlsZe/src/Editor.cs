/*
 * Exposes EditorBase as a toolbox control with no added behaviour of its own.
 */
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
using Jallavik.Cms.Interfaces.Context;
using System.Drawing;
using System.Web.UI.HtmlControls;
using System.ComponentModel;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	[ToolboxBitmap(typeof(Editor), "Resources.Jallavik.bmp")]
	[ToolboxData("<{0}:Editor runat=server> </{0}:Editor>")]
	[ToolboxItem(true)]
	public class Editor : EditorBase
	{
		public Editor()
		{

		}

		public Editor(string txt)
		{

		}
	}
}
