using System.ComponentModel;
using System.Drawing;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	/// <summary>
	/// The root of an ZenteTo Controls Form.  Performs tasks that need to run before or after a form 
	/// validates.  Also provides a hook for Blueprint specific CSS.
	/// </summary>
	[ToolboxBitmap(typeof(Blueprint), "Resources.Jallavik.bmp")]
	[ToolboxData("<{0}:Blueprint runat=server></{0}:Blueprint>")]
	[Designer(typeof(ZenteToControlDesigner))]
    public class Blueprint : Widgets.BlueprintBase
	{
		/// <summary>
		/// All behaviour comes from BlueprintBase; the designer attribute gives design-time
		/// rendering through ZenteToControlDesigner.
		/// </summary>
		public Blueprint() {}
	}
}
