using Jallavik.Cms.Common.Calendar;
using Jallavik.Cms.Extensibility;

namespace Jallavik.Cms.Search.Strategies
{
    /// <summary>
    /// Passes the strategy onto the ICrawler
    /// </summary>
    public class SearchWebEventStrategy : WebEventStrategy
    {
        /// <summary>
        /// Cnstructor
        /// </summary>
        public SearchWebEventStrategy()
        {
            // The crawler is fetched once in the constructor; the property is declared after it
            // only by layout, and the order has no effect at runtime.
            Crawler = ObjectFactory.GetCrawler();
        }

        #region StrategyMembers

        /// <summary>
        /// Gets or sets the Crawler
        /// </summary>
        private ICrawler Crawler { get; set; }

        #endregion

        #region WebEventStrategy Members

        /// <summary>
        /// Publishes the Web Event to the crawler
        /// </summary>
        /// <param name="eventData">the data for the web event</param>
        /// <param name="eventArgs">the cms event args</param>
        public override void OnAfterPublish(WebEventData eventData, CmsEventArgs eventArgs)
        {
            // Publish, add and update all map to the same PublishWebEvent call, so the crawler
            // cannot tell a newly added event from an updated or published one.
            Crawler.PublishWebEvent(eventData);
        }

        /// <summary>
        /// Add the Web Event to the crawler
        /// </summary>
        /// <param name="eventData">the data for the web event</param>
        /// <param name="eventArgs">the cms event args</param>
        public override void OnAfterAdd(WebEventData eventData, CmsEventArgs eventArgs)
        {
            // Add is sent as a publish too, so an event that has only been added, not published,
            // is still handed to the crawler as published.
            Crawler.PublishWebEvent(eventData);
        }

        /// <summary>
        /// Publishes the updated Web Event to the crawler
        /// </summary>
        /// <param name="eventData">the data for the web event</param>
        /// <param name="eventArgs">the cms event args</param>
        public override void OnAfterUpdate(WebEventData eventData, CmsEventArgs eventArgs)
        {
            Crawler.PublishWebEvent(eventData);
        }

        /// <summary>
        /// Deletes the Web Event to the crawler
        /// </summary>
        /// <param name="id">The id of the web event</param>
        /// <param name="eventArgs">the cms event args</param>
        public override void OnAfterDelete(long id, CmsEventArgs eventArgs)
        {
            // Only delete has its own crawler call, and it takes the bare id.
            Crawler.DeleteWebEvent(id);
        }

        #endregion
    }
}
