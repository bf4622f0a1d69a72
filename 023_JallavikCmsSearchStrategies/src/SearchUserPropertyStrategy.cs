namespace Jallavik.Cms.Search.Strategies
{
    using Jallavik.Cms.Extensibility;

    /// <summary>
    /// Defines the <see cref="SearchUserPropertyStrategy" />
    /// </summary>
    public class SearchUserPropertyStrategy : UserCustomPropertyStrategy
    {
        /// <summary>
        /// Gets or sets the Crawler
        /// </summary>
        private ICrawler Crawler { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="SearchUserPropertyStrategy"/> class.
        /// </summary>
        public SearchUserPropertyStrategy()
        {
            // Unlike the alias strategy, the crawler is fetched once at construction, so a failing
            // factory breaks creation of this strategy rather than the first event.
            this.Crawler = ObjectFactory.GetCrawler();
        }

        /// <summary>
        /// Sends the data on to the ICrawler
        /// </summary>
        /// <param name="userCustomPropertyData">The User Custom Property</param>
        /// <param name="eventArgs">Arguments that are used to enable state sharing while indexed objects are created.</param>
        public override void OnAfterAddUserCustomProperty(Cms.UserCustomPropertyData userCustomPropertyData, CmsEventArgs eventArgs)
        {
            this.Crawler.AddUserProperty(userCustomPropertyData);
        }

        /// <summary>
        /// Sends the data on to the ICrawler
        /// </summary>
        /// <param name="userCustomPropertyData">The User Custom Property</param>
        /// <param name="eventArgs">Arguments that are used to enable state sharing while indexed objects are created.</param>
        public override void OnAfterUpdateUserCustomProperty(Cms.UserCustomPropertyData userCustomPropertyData, CmsEventArgs eventArgs)
        {
            this.Crawler.UpdateUserProperty(userCustomPropertyData);
        }

        /// <summary>
        /// Sends the data on to the ICrawler
        /// </summary>
        /// <param name="id">The Id of the User CustomProperty</param>
        /// <param name="eventArgs">Arguments that are used to enable state sharing while indexed objects are created.</param>
        public override void OnBeforeDeleteUserCustomProperty(long id, CmsEventArgs eventArgs)
        {
            // This hooks the Before-delete event, not an After one, so the crawler is told before
            // the property is removed; if the delete later fails, the index has already dropped
            // it.
            this.Crawler.DeleteUserProperty(id);
        }
    }
}
