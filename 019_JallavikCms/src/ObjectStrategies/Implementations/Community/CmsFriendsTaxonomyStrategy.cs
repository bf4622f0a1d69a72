/*
 * After a friend taxonomy is updated or deleted, runs the base handler first and then clears the
 * "friendTaxonomy:{id}" cache entry. The key uses the deleted id or the updated taxonomy data's
 * Id.
 */
namespace Jallavik.Cms.ObjectStrategies.Implementations.Community
{
    using Jallavik.Cms;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Community;

    public class CmsFriendsTaxonomyStrategy : FriendsTaxonomyStrategy
    {
        public override void OnAfterDeleteFriendTaxonomy(long id, CmsEventArgs eventArgs)
        {
            base.OnAfterDeleteFriendTaxonomy(id, eventArgs);
            Context.Cache.Invalidate("friendTaxonomy:" + id);
        }

        public override void OnAfterUpdateFriendTaxonomy(FriendTaxonomyData friendTaxonomyData, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdateFriendTaxonomy(friendTaxonomyData, eventArgs);
            Context.Cache.Invalidate("friendTaxonomy:" + friendTaxonomyData.Id);
        }
    }
}
