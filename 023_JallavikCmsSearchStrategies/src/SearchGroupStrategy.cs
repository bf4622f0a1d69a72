/*
 * Keeps community groups in the search index: adds, updates and deletes are forwarded to a shared
 * crawler, and membership changes reindex the whole group.
 */
using Jallavik.Cms.Community;
using Jallavik.Cms.Extensibility;

namespace Jallavik.Cms.Search.Strategies
{
    public class SearchGroupStrategy : CommunityGroupStrategy
    {
        private ICrawler Crawler { get; set; }

        public SearchGroupStrategy()
        {
            Crawler = ObjectFactory.GetCrawler();
        }

        public override void OnAdd(CommunityGroupData groupData, CmsEventArgs eventArgs)
        {
            Crawler.AddGroup(groupData);
        }

        public override void OnDelete(long id, CmsEventArgs eventArgs)
        {
            Crawler.DeleteGroup(id);
        }

        public override void OnUpdate(CommunityGroupData groupData, CmsEventArgs eventArgs)
        {
            Crawler.UpdateGroup(groupData);
        }

        public override void OnAfterUserAdd(long communityGroupId, long userId, CmsEventArgs eventArgs)
        {
            // Membership events carry only ids, so the group is reloaded through a freshly
            // obtained group manager and reindexed as a whole, leaving the index with the group as
            // it stands after the change.
            ICommunityGroupManager manager = ObjectFactory.GetCommunityGroupManager();
            Crawler.UpdateGroup(manager.GetItem(communityGroupId));
        }

        public override void OnAfterUserDelete(long communityGroupId, long userId, CmsEventArgs eventArgs)
        {
            // Removing a user follows the same reload-and-reindex path as adding one.
            ICommunityGroupManager manager = ObjectFactory.GetCommunityGroupManager();
            Crawler.UpdateGroup(manager.GetItem(communityGroupId));
        }
    }
}
