/*
 * Declares empty Before and After hooks for adding, updating and deleting library items; add and
 * update receive a LibraryData, delete receives only an id.
 */
namespace Jallavik.Cms.Extensibility
{
	using Jallavik.Cms.Common;

	public abstract class LibraryStrategy : StrategyBase
	{
		public virtual void OnBeforeAdd(LibraryData taxonomyData, CmsEventArgs eventArgs) { }
		public virtual void OnAfterAdd(LibraryData taxonomyData, CmsEventArgs eventArgs) { }

		public virtual void OnBeforeUpdate(LibraryData taxonomyData, CmsEventArgs eventArgs) { }
		public virtual void OnAfterUpdate(LibraryData taxonomyData, CmsEventArgs eventArgs) { }

		public virtual void OnBeforeDelete(long id, CmsEventArgs eventArgs) { }
		public virtual void OnAfterDelete(long id, CmsEventArgs eventArgs) { }
	}
}
