namespace Jallavik.Cms.Search.Strategies
{
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Instrumentation;

    /// <summary>
    /// Defines the <see cref="SearchUserStrategy" />
    /// </summary>
    internal class SearchUserStrategy : UserStrategy
    {
        /// <summary>
        /// Gets or sets the Crawler
        /// </summary>
        private ICrawler Crawler { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="SearchUserStrategy"/> class.
        /// </summary>
        public SearchUserStrategy() : base()
        {
            // The crawler is fetched once per instance when it is built, and every handler below
            // reuses it.
            this.Crawler = ObjectFactory.GetCrawler();
        }

        /// <summary>
        /// Sends the data on to the ICrawler
        /// </summary>
        /// <param name="userData">The User Data</param>
        /// <param name="eventArgs">Arguments that are used to enable state sharing while indexed objects are created.</param>
        public override void OnAfterAddUser(Cms.UserData userData, CmsEventArgs eventArgs)
        {
            // The start and end log calls wrap only the crawler call, with no try/finally, so if
            // the crawler throws, the end entry is not written and the exception passes up to the
            // code that raised the event.
            Log.WriteStartMethod();
            this.Crawler.AddUser(userData);
            Log.WriteEndMethod();
        }

        /// <summary>
        /// Sends the data on to the ICrawler
        /// </summary>
        /// <param name="userData">The User Data</param>
        /// <param name="eventArgs">Arguments that are used to enable state sharing while indexed objects are created.</param>
        public override void OnAfterUpdateUser(Cms.UserData userData, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();
            this.Crawler.UpdateUser(userData);
            Log.WriteEndMethod();
        }

        /// <summary>
        /// Sends the data on to the ICrawler
        /// </summary>
        /// <param name="Id">The Id of the User</param>
        /// <param name="eventArgs">Arguments that are used to enable state sharing while indexed objects are created.</param>
        public override void OnAfterDeleteUser(long Id, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();
            this.Crawler.DeleteUser(Id);
            Log.WriteEndMethod();
        }

        /// <summary>
        /// Sends the data on to the ICrawler
        /// </summary>
        /// <param name="userOneId">The id of the first user</param>
        /// <param name="userTwoId">The id of the second user</param>
        /// <param name="eventArgs">Arguments that are used to enable state sharing while indexed objects are created.</param>
        public override void OnAfterAddColleague(long userOneId, long userTwoId, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();
            // The two user ids are passed on in the order received; whether the crawler treats the
            // colleague link as undirected is up to its implementation.
            this.Crawler.AddColleague(userOneId, userTwoId);
            Log.WriteEndMethod();
        }

        /// <summary>
        /// Sends the data on to the ICrawler
        /// </summary>
        /// <param name="userOneId">The id of the first user</param>
        /// <param name="userTwoId">The id of the second user</param>
        /// <param name="eventArgs">Arguments that are used to enable state sharing while indexed objects are created.</param>
        public override void OnAfterDeleteColleague(long userOneId, long userTwoId, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();
            // Removal uses the same argument order as AddColleague, so a link added as (a, b) is
            // removed by the same pair.
            this.Crawler.DeleteColleague(userOneId, userTwoId);
            Log.WriteEndMethod();
        }
    }
}
