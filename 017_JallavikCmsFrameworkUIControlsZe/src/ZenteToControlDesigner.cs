using System.ComponentModel;
using System.Web;
using System.Web.UI;
using System.Web.UI.Design;
using System.Web.UI.WebControls;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	/// <summary>
	/// A designer that only turns off resizing, used by ZenteTo container controls.
	/// </summary>
	[ToolboxItem(false)]
	[Browsable(false)]
	[Bindable(false)]
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class ZenteToControlDesigner : ContainerControlDesigner
	{
		#region Public Properties
		public override bool AllowResize
		{
			get { return false; }
		}
		#endregion
	}
}
