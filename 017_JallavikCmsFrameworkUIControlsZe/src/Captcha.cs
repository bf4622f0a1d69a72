/*
 * Exposes the captcha widget from CaptchaBase as a toolbox control, adding only toolbox metadata
 * and an empty constructor.
 */
using System.Web;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Interfaces.Context;
using System.Drawing;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	[ToolboxBitmap(typeof(Captcha), "Resources.Jallavik.bmp")]
	[ToolboxData("<{0}:Captcha runat=server ></{0}:Captcha>")]
	public class Captcha : CaptchaBase
	{
		public Captcha()
		{

		}
	}
}
