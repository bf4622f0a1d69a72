/*
 * Passes forum activity to the search crawler: new topics and replies are added, edited topics are
 * updated, and each argument is forwarded unchanged.
 */
using Jallavik.Cms.Extensibility;

namespace Jallavik.Cms.Search.Strategies
{
    public class SearchForumStrategy : ForumStrategy
    {
        public SearchForumStrategy()
        {
            Crawler = ObjectFactory.GetCrawler();
        }

        private ICrawler Crawler { get; set; }

        public override void OnAfterAddTopic(DiscussionTopic topic, CmsEventArgs eventArgs)
        {
            Crawler.AddDiscussionTopic(topic);
        }

        /// <summary>
        /// A reply arrives as TaskData and is indexed through the crawler's reply method, separate
        /// from the topic methods.
        /// </summary>
        public override void OnAfterAddTopicReply(TaskData topicReply, CmsEventArgs eventArgs)
        {
            Crawler.AddDiscussionReply(topicReply);
        }

        public override void OnAfterUpdateTopic(DiscussionTopic forum, CmsEventArgs eventArgs)
        {
            Crawler.UpdateDiscussionTopic(forum);
        }
    }
}
