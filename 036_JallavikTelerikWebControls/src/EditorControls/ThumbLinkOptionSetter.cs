/*
 * Abstract base for thumbnail-link option controls that derived editor controls must subclass.
 */
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Jallavik.Telerik.WebControls.EditorControls
{
	public abstract class ThumbLinkOptionSetter : BaseEditorControl
	{
		protected ThumbLinkOptionSetter()
		{
		}
	}
}
