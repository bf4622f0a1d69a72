/*
 * Drop-down button tool with type code "DB"; it adds no members, so it is written exactly as
 * ToolbarDropDownBase writes it.
 */
namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	public class ToolbarDropDownButton : ToolbarDropDownBase
	{
		public ToolbarDropDownButton(string commandName, bool isEnabled, bool isVisible) : base("DB", commandName, isEnabled, isVisible)
		{
		}

		public ToolbarDropDownButton(string commandName, bool isEnabled) : this(commandName, isEnabled, true) {}
		public ToolbarDropDownButton(string commandName) : this(commandName, true, true) {}
	}
}
