/*
 * Declares empty Before and After hooks for adding, deleting, updating, copying and moving a
 * folder, each with a CmsEventArgs. A subclass overrides only what it needs; the class declares no
 * constructor, so the compiler supplies a protected parameterless one.
 */
namespace Jallavik.Cms.Extensibility
{
	using Jallavik.Cms.Common;

	/// <summary>
	/// Handles Jallavik CMS Folder events for strategies
	/// </summary>
	public abstract class FolderStrategy : StrategyBase
	{
		public virtual void OnBeforeAddFolder(FolderData folderData, CmsEventArgs eventArgs) { }
		public virtual void OnAfterAddFolder(FolderData folderData, CmsEventArgs eventArgs) { }

		public virtual void OnBeforeDeleteFolder(long Id, CmsEventArgs eventArgs) { }
		public virtual void OnAfterDeleteFolder(long Id, CmsEventArgs eventArgs) { }

		public virtual void OnBeforeUpdateFolder(FolderData folderData, CmsEventArgs eventArgs) { }
		public virtual void OnAfterUpdateFolder(FolderData folderData, CmsEventArgs eventArgs) { }

		/// <summary>
		/// Copy hooks take the original folder id and the new folder id.
		/// </summary>
		public virtual void OnBeforeCopy(long oldFolderID, long newFolderID, CmsEventArgs eventArgs) { }
		public virtual void OnAfterCopy(long oldFolderID, long newFolderID, CmsEventArgs eventArgs) { }

		/// <summary>
		/// Move hooks take only the folder id.
		/// </summary>
		public virtual void OnBeforeMove(long folderID, CmsEventArgs eventArgs) { }
		public virtual void OnAfterMove(long folderID, CmsEventArgs eventArgs) { }
	}
}
