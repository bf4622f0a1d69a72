/*
 * Gives StrategyBase subclasses empty, overridable hooks for deleting and updating a favorite
 * taxonomy entry, each taking a CmsEventArgs.
 */
namespace Jallavik.Cms.Extensibility
{
	using Jallavik.Cms.Community;

	/// <summary>
	/// Handles favorite taxonomy events for strategies
	/// </summary>
	public abstract class FavoriteTaxonomyStrategy : StrategyBase
	{
		public FavoriteTaxonomyStrategy() { }

		public virtual void OnAfterDeleteFavoriteTaxonomy(long id, CmsEventArgs eventArgs) { }
		public virtual void OnAfterUpdateFavoriteTaxonomy(FavoriteTaxonomyData favoriteTaxonomyData, CmsEventArgs eventArgs) { }
	}
}
