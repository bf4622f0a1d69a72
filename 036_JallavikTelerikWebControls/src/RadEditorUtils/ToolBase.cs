/*
 * Declares empty internal classes that join ToolBase with the IToolButton and IToolDropdown
 * interfaces.
 */
namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	internal abstract class ToolBase
	{
	}

	internal class ToolButton : ToolBase, IToolButton
	{
	}

	internal class ToolDropDown : ToolBase, IToolDropdown
	{
	}

	internal class ToolDropButton : ToolButton, IToolDropdown
	{
	}
}
