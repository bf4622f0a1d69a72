/*
 * After a favorite is updated or deleted, runs the base handler first and then clears the
 * "favorite:{id}" cache entry. The key uses the deleted id or the updated item's Id.
 */
namespace Jallavik.Cms.Extensibility
{
    using Jallavik.Cms;
    using Jallavik.Cms.Community;
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Search;

    public class CmsFavoriteStrategy : FavoriteStrategy
    {
        public override void OnAfterDeleteFavorite(long id, CmsEventArgs eventArgs)
        {
            base.OnAfterDeleteFavorite(id, eventArgs);
            Context.Cache.Invalidate("favorite:" + id);
        }

        public override void OnAfterUpdateFavorite(FavoriteItemData favoriteItemData, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdateFavorite(favoriteItemData, eventArgs);
            Context.Cache.Invalidate("favorite:" + favoriteItemData.Id);
        }
    }
}
