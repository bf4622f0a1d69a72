/*
 * After a favorite taxonomy is updated or deleted, runs the base handler first and then clears the
 * "favoriteTaxonomy:{id}" cache entry. The key uses the deleted id or the updated taxonomy data's
 * Id.
 */
namespace Jallavik.Cms.Extensibility
{
    using Jallavik.Cms;
    using Jallavik.Cms.Community;
    using Jallavik.Cms.Extensibility;

    public class CmsFavoriteTaxonomyStrategy : FavoriteTaxonomyStrategy
    {
        public override void OnAfterDeleteFavoriteTaxonomy(long id, CmsEventArgs eventArgs)
        {
            base.OnAfterDeleteFavoriteTaxonomy(id, eventArgs);
            Context.Cache.Invalidate("favoriteTaxonomy:" + id);
        }

        public override void OnAfterUpdateFavoriteTaxonomy(FavoriteTaxonomyData favoriteTaxonomyData, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdateFavoriteTaxonomy(favoriteTaxonomyData, eventArgs);
            Context.Cache.Invalidate("favoriteTaxonomy:" + favoriteTaxonomyData.Id);
        }
    }
}
