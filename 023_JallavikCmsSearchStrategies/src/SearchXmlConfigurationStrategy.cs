namespace Jallavik.Cms.Search.Strategies
{
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Instrumentation;

    /// <summary>
    /// Defines the <see cref="SearchXmlConfigurationStrategy" />
    /// </summary>
    public class SearchXmlConfigurationStrategy : XmlConfigurationStrategy
    {
        /// <summary>
        /// Gets or sets the Crawler
        /// </summary>
        private ICrawler Crawler { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="SearchXmlConfigurationStrategy"/> class.
        /// </summary>
        public SearchXmlConfigurationStrategy()
        {
            // The crawler is fetched once per instance and shared by all four handlers.
            this.Crawler = ObjectFactory.GetCrawler();
        }

        /// <summary>
        /// Sends the data on to the ICrawler
        /// </summary>
        /// <param name="data">the data</param>
        /// <param name="eventArgs">Arguments that are used to enable state sharing while indexed objects are created.</param>
        public override void OnAfterUpdateXmlConfiguration(Cms.XmlConfigData data, CmsEventArgs eventArgs)
        {
            // No try/finally is used, so a crawler exception skips WriteEndMethod and passes up to
            // the caller.
            Log.WriteStartMethod();
            this.Crawler.UpdateXmlConfiguration(data);
            Log.WriteEndMethod();
        }

        /// <summary>
        /// Sends the data on to the ICrawler
        /// </summary>
        /// <param name="id">the data</param>
        /// <param name="eventArgs">Arguments that are used to enable state sharing while indexed objects are created.</param>
        public override void OnAfterDeleteXmlConfiguration(long id, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();
            this.Crawler.DeleteXmlConfiguration(id);
            Log.WriteEndMethod();
        }

        /// <summary>
        /// Sends the data on to the ICrawler
        /// </summary>
        /// <param name="data">the data</param>
        /// <param name="eventArgs">Arguments that are used to enable state sharing while indexed objects are created.</param>
        public override void OnAfterPublishXmlConfiguration(Cms.XmlConfigData data, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();
            // A publish is sent to the crawler as an add, not an update, so the crawler receives
            // the published configuration as a new entry.
            this.Crawler.AddXmlConfiguration(data);
            Log.WriteEndMethod();
        }

        /// <summary>
        /// Sends the data on to the ICrawler
        /// </summary>
        /// <param name="data">the data</param>
        /// <param name="eventArgs">Arguments that are used to enable state sharing while indexed objects are created.</param>
        public override void OnAfterUpdateXmlIndex(Cms.XmlConfigData data, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();
            // Index updates use a separate crawler call from configuration updates, even though
            // both take the same XmlConfigData.
            this.Crawler.UpdateXmlIndex(data);
            Log.WriteEndMethod();
        }
    }
}
