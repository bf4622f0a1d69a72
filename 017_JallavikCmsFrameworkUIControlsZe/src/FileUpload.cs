/*
 * Exposes FileUploadBase as a toolbox control, adding only toolbox metadata.
 */
using System.Drawing;
using System.Web.UI;
using System.Web.UI.WebControls;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	[ToolboxBitmap(typeof(FileUpload), "Resources.Jallavik.bmp")]
	[ToolboxData("<{0}:FileUpload runat=\"server\"></{0}:FileUpload>")]
	public class FileUpload : FileUploadBase
	{
		public FileUpload()
		{

		}
	}
}
