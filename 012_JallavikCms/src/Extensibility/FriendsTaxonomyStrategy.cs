/*
 * Gives StrategyBase subclasses empty, overridable hooks for deleting and updating a friend
 * taxonomy entry, each taking a CmsEventArgs.
 */
namespace Jallavik.Cms.Extensibility
{
	using Jallavik.Cms.Community;

	/// <summary>
	/// Handles friend taxonomy events for strategies
	/// </summary>
	public abstract class FriendsTaxonomyStrategy : StrategyBase
	{
		public FriendsTaxonomyStrategy() { }

		public virtual void OnAfterDeleteFriendTaxonomy(long id, CmsEventArgs eventArgs) { }
		public virtual void OnAfterUpdateFriendTaxonomy(FriendTaxonomyData friendTaxonomyData, CmsEventArgs eventArgs) { }
	}
}
