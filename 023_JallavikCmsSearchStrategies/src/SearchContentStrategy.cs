using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Search;

namespace Jallavik.Cms.Search.Strategies
{
    /// <summary>
    /// Event Handler for Jallavik.Cms item's search indexing
    /// </summary>
    class SearchContentStrategy : ContentStrategy
    {
        /// <summary>
        /// Allow mock crawler in unit test. 
        /// </summary>
        private ICrawler Crawler { get; set; }
        #region Constructor
        /// <summary>
        /// Create a new instance of the <see cref="SearchContentStrategy"/> class
        /// </summary>
        public SearchContentStrategy()
        {
            // Each strategy gets its own crawler from the factory; the private setter lets a unit
            // test put a mock in its place.
            this.Crawler = ObjectFactory.GetCrawler();
        }
        #endregion


        #region OnAfterPublishContent(ContentData contentData, CmsEventArgs eventArgs)
        /// <summary>
        /// Corresponds to the cms_after_contentpublish event.
        /// This event listener will add the published content to the search index
        /// </summary>
        public override void OnAfterPublishContent(ContentData contentData, CmsEventArgs eventArgs)
        {
            // Start and end log calls bracket the crawler call; an exception from the crawler
            // skips the end entry.
            Log.WriteStartMethod();

            this.Crawler.AddContent(contentData);
            Log.WriteEndMethod();
        }
        #endregion

        #region OnBeforeDeleteContent(long id, CmsEventArgs eventArgs)
        /// <summary>
        /// Corresponds to the cms_after_contentdelete event.
        /// This event listener will Delete items in the database, 
        /// so no further processing of the database is required
        /// </summary>
        public override void OnBeforeDeleteContent(long id, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();

            this.Crawler.DeleteContent(id);
            Log.WriteEndMethod();
        }
        #endregion

        #region OnAfterUpdateContent(ContentData contentData, CmsEventArgs eventArgs)
        /// <summary>
        /// Corresponds to the cms_after_contentupdate event.
        /// This event listener will update items in the database, 
        /// so execept for DataDeleted, no further processing of the database is required
        /// </summary>
        public override void OnAfterUpdateContent(ContentData contentData, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();

            this.Crawler.UpdateContent(contentData);
            Log.WriteEndMethod();
        }
        #endregion

        #region ContentStatusApproved
        /// <summary>
        /// Not read anywhere in this class.
        /// </summary>
        private const string ContentStatusApproved = "A";
        #endregion
    }
}
