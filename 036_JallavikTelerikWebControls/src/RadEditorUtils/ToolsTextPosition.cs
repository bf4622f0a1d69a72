namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	/// <summary>
	/// Where a tool's text goes relative to its icon: under it (Bottom) or beside it (Right).
	/// </summary>
	public enum ToolsTextPosition
	{
		Bottom,
		Right
	}

	/// <summary>
	/// Which localization files a LocalizationBuilder reads: the editor's (Main.xml, Modules.xml)
	/// or a dialog's (DialogMain.xml and the dialog's own file).
	/// </summary>
	internal enum LocalizationType
	{
		Editor,
		Dialog
	}

	/// <summary>
	/// Marker of the button tool kinds.
	/// </summary>
	internal interface IToolButton
	{
	}

	/// <summary>
	/// Marker of the drop-down tool kinds.
	/// </summary>
	internal interface IToolDropdown
	{
	}
}
