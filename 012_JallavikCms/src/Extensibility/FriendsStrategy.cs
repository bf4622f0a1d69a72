/*
 * Gives StrategyBase subclasses empty, overridable hooks for deleting and updating a friend entry.
 */
namespace Jallavik.Cms.Extensibility
{
	using Jallavik.Cms.Community;

	/// <summary>
	/// Handles friend events for strategies
	/// </summary>
	public abstract class FriendsStrategy : StrategyBase
	{
		public FriendsStrategy() { }

		public virtual void OnAfterDeleteFriend(long id, CmsEventArgs eventArgs) { }
		public virtual void OnAfterUpdateFriend(FriendsData friendsData, CmsEventArgs eventArgs) { }
	}
}
