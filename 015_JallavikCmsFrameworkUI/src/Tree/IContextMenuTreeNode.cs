namespace Jallavik.Cms.Framework.UI.Tree
{
	/// <summary>
	/// A context menu tree node contains menu values used for customizing a tree control's context menu.
	/// </summary>
	public interface IContextMenuTreeNode : ITreeNode
	{
		/// <summary>
		/// Holds a value used to customise the tree control's context menu.
		/// </summary>
		string SomeContextMenuValue { get; set; }
	}
}
