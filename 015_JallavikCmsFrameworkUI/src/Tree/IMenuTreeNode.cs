namespace Jallavik.Cms.Framework.UI.Tree
{
	using System.Collections.Generic;

	/// <summary>
	/// A menu tree node contains properties concerning a menu used to generate a tree structure.
	/// </summary>
	public interface IMenuTreeNode : ITreeNode
	{
		string Description { get; set; }

		bool ImageOverride { get; set; }

		string ImagePath { get; set; }

		/// <summary>
		/// Gives the order among sibling menu items.
		/// </summary>
		int Ordinal { get; set; }

		string Target { get; set; }

		/// <summary>
		/// A string id, unlike the long FolderId of the same node.
		/// </summary>
		string ItemId { get; set; }
		
		string Template { get; set; }

		/// <summary>
		/// Folders and templates associated with the menu item.
		/// </summary>
		List<long> AssociatedFolders { get; set; }

		List<string> AssociatedTemplates { get; set; }

		long FolderId { get; set; }

		string ContentType { get; set; }

		string LinkType { get; set; }
	}
}
