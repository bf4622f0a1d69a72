/*
 * Offers empty hooks for tag add, update and delete and for a tag being assigned to or removed
 * from an object.
 */
namespace Jallavik.Cms.Extensibility
{
	using Jallavik.Cms.Common;

	/// <summary>
	/// Handles tag events for strategies
	/// </summary>
	public abstract class TagStrategy : StrategyBase
	{
		public TagStrategy() { }

		public virtual void OnAdd(TagData tagData, CmsEventArgs eventArgs) { }
		public virtual void OnUpdate(TagData tagData, CmsEventArgs eventArgs) { }

		public virtual void OnAfterObjectTagged(TagAssignmentData tagAssignment, CmsEventArgs eventArgs) { }
		/// <summary>
		/// Removal passes tag id, object id, object type and user id separately, not a
		/// TagAssignmentData.
		/// </summary>
		public virtual void OnAfterObjectTagDeleted(long tagId, long objectId, EkEnumeration.CMSObjectTypes objectType, long userId, CmsEventArgs eventArgs) { }

		public virtual void OnDelete(long id, CmsEventArgs eventArgs) { }
		/// <summary>
		/// OnBeforeDelete and OnDelete are separate hooks for the same id.
		/// </summary>
		public virtual void OnBeforeDelete(long id, CmsEventArgs eventArgs) { }
	}
}
