/*
 * Declares a table-border editor control that adds nothing to BaseEditorControl.
 */
using System.Web.UI;

namespace Jallavik.Telerik.WebControls.EditorControls
{
	public class TableBorderControl : BaseEditorControl
	{
		public TableBorderControl()
		{
		}
	}
}
