/*
 * Declares paired Before and After hooks for content add, delete, publish, update, submit, copy,
 * move and archive, all with empty bodies, so a subclass overrides only the events it handles.
 * Hooks receive either the full ContentData or just ids, and each also gets a CmsEventArgs.
 */
namespace Jallavik.Cms.Extensibility
{
	/// <summary>
	/// Handles content events for strategies
	/// </summary>
	public abstract class ContentStrategy : StrategyBase
	{
		public ContentStrategy() { }

		public virtual void OnBeforeAddContent(ContentData contentData, CmsEventArgs eventArgs) { }
		public virtual void OnAfterAddContent(ContentData contentData, CmsEventArgs eventArgs) { }

		public virtual void OnBeforeDeleteContent(long id, CmsEventArgs eventArgs) { }
		public virtual void OnAfterDeleteContent(long id, CmsEventArgs eventArgs) { }

		public virtual void OnBeforePublishContent(ContentData contentData, CmsEventArgs eventArgs) { }
		public virtual void OnAfterPublishContent(ContentData contentData, CmsEventArgs eventArgs) { }

		public virtual void OnBeforeUpdateContent(ContentData contentData, CmsEventArgs eventArgs) { }
		public virtual void OnAfterUpdateContent(ContentData contentData, CmsEventArgs eventArgs) { }

		/// <summary>
		/// Submit and move hooks receive only the content id, not a ContentData object.
		/// </summary>
		public virtual void OnBeforeSubmitContent(long contentId, CmsEventArgs eventArgs) { }
		public virtual void OnAfterSubmitContent(long contentId, CmsEventArgs eventArgs) { }

		/// <summary>
		/// Copy hooks receive both the source content id and the id of the new copy.
		/// </summary>
		public virtual void OnBeforeCopyContent(long contentId, long newId, CmsEventArgs eventArgs) { }
		public virtual void OnAfterCopyContent(long contentId, long newId, CmsEventArgs eventArgs) { }
		/// <summary>
		/// This overload adds a language id; overriding the other OnAfterCopyContent does not
		/// override this one.
		/// </summary>
		public virtual void OnAfterCopyContent(long contentId, long newId, int languageid, CmsEventArgs eventArgs) { }

		public virtual void OnBeforeMoveContent(long contentId, CmsEventArgs eventArgs) { }
		public virtual void OnAfterMoveContent(long contentId, CmsEventArgs eventArgs) { }

		public virtual void OnBeforeContentArchive(ContentData contentData, CmsEventArgs eventArgs) { }
		public virtual void OnAfterContentArchive(ContentData contentData, CmsEventArgs eventArgs) { }
	}
}
