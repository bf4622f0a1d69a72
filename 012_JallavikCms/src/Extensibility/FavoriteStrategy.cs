/*
 * Gives StrategyBase subclasses empty, overridable hooks for deleting and updating a favorite
 * item.
 */
namespace Jallavik.Cms.Extensibility
{
	using Jallavik.Cms.Community;

	/// <summary>
	/// Handles favorite events for strategies
	/// </summary>
	public abstract class FavoriteStrategy : StrategyBase
	{
		public FavoriteStrategy() { }

		public virtual void OnAfterDeleteFavorite(long id, CmsEventArgs eventArgs) { }
		public virtual void OnAfterUpdateFavorite(FavoriteItemData favoriteItemData, CmsEventArgs eventArgs) { }
	}
}
