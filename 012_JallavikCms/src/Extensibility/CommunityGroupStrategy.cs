/*
 * Offers empty, overridable hooks for adding, updating and deleting a community group, and for a
 * user being added to or removed from one, each paired with a CmsEventArgs.
 */
namespace Jallavik.Cms.Extensibility
{
	/// <summary>
	/// Handles community group events for strategies
	/// </summary>
	public abstract class CommunityGroupStrategy : StrategyBase
	{
		public CommunityGroupStrategy() { }

		public virtual void OnAdd(CommunityGroupData groupData, CmsEventArgs eventArgs) { }
		public virtual void OnUpdate(CommunityGroupData groupData, CmsEventArgs eventArgs) { }
		public virtual void OnDelete(long id, CmsEventArgs eventArgs) { }

		/// <summary>
		/// Both membership hooks take the group id and the user id as separate values rather than a
		/// data object.
		/// </summary>
		public virtual void OnAfterUserAdd(long CommunityGroupId, long userId, CmsEventArgs eventArgs) { }
		public virtual void OnAfterUserDelete(long CommunityGroupId, long userId, CmsEventArgs eventArgs) { }
	}
}
