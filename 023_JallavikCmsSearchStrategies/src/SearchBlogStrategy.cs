/*
 * Forwards blog events to the search crawler; publishing a blog post adds that post's content to
 * the index.
 */
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Extensibility.Content;

namespace Jallavik.Cms.Search.Strategies
{
    public class SearchBlogStrategy : BlogStrategy
    {
        public SearchBlogStrategy()
        {
            // The crawler is fetched once here and reused by every handler of this instance.
            Crawler = ObjectFactory.GetCrawler();
        }

        private ICrawler Crawler { get; set; }

        public override void OnAfterAddBlogComment(BlogComment comment, CmsEventArgs args)
        {
        }

        public override void OnAfterPublishBlogPost(ContentData data, CmsEventArgs args)
        {
            Crawler.AddContent(data);
        }
    }
}
