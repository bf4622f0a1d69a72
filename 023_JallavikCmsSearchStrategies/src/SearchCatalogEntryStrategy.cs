/*
 * Mirrors catalog entry changes into the search index, passing the entry id to the crawler when an
 * entry is published or deleted.
 */
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Extensibility.Commerce;

namespace Jallavik.Cms.Search.Strategies
{
    public class SearchCatalogEntryStrategy : CatalogEntryStrategy
    {
        public SearchCatalogEntryStrategy()
        {
            // One crawler per strategy instance, shared by both handlers.
            Crawler = ObjectFactory.GetCrawler();
        }

        private ICrawler Crawler { get; set; }

        public override void OnAfterDelete(long entryId, CmsEventArgs args)
        {
            Crawler.DeleteCatalogEntry(entryId);
        }

        public override void OnAfterPublish(long entryId, CmsEventArgs args)
        {
            Crawler.PublishCatalogEntry(entryId);
        }
    }
}
