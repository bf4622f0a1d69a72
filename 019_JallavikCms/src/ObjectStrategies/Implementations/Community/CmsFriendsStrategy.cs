/*
 * After a friend entry is updated or deleted, runs the base handler and then clears a
 * "friend:{id}" cache entry. Delete keys by the id it receives, while update keys by the UserId of
 * the friends data.
 */
namespace Jallavik.Cms.ObjectStrategies.Implementations.Community
{
    using Jallavik.Cms;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Community;

    public class CmsFriendsStrategy : FriendsStrategy
    {
        public override void OnAfterDeleteFriend(long id, CmsEventArgs eventArgs)
        {
            base.OnAfterDeleteFriend(id, eventArgs);
            Context.Cache.Invalidate("friend:" + id);
        }

        public override void OnAfterUpdateFriend(FriendsData friendsData, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdateFriend(friendsData, eventArgs);
            Context.Cache.Invalidate("friend:" + friendsData.UserId);
        }
    }
}
