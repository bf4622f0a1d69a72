/*
 * Supplies fixed implementations of the CMS request, locale, search settings, synonym and
 * suggested-result interfaces, plus a WCF Solr query service that records the request it receives.
 * SearchFixture hosts that service on a free loopback port and writes the address into
 * TestSearchSettings.QueryService. TestSearchSettings.GetItem builds its settings from its static
 * fields at every call, so such changes are seen at once. Because tests change these statics while
 * running, the classes that use them belong to the Search collection, which shares one fixture and
 * does not run its tests in parallel.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using Jallavik.Cms.BusinessObjects.Localization;
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;
using Jallavik.Cms.Search.Proxies.SolrQueryService;
using Xunit;

namespace Jallavik.Cms.Search.Tests
{
    /// <summary>The request App.config maps: English content on the site database.</summary>
    public class TestRequestInfoProvider : IRequestInfoProvider
    {
        /// <summary>
        /// 1033 matches the only locale TestLocaleManager returns and the only language for which
        /// TestSynonyms has a set.
        /// </summary>
        public EkRequestInformation GetRequestInformation()
        {
            return new EkRequestInformation
            {
                ConnectionString = "Data Source=localhost;Initial Catalog=JallavikCms;Integrated Security=SSPI",
                ContentLanguage = 1033,
                DefaultContentLanguage = 1033
            };
        }
    }

    /// <summary>The site's locales: English only.</summary>
    public class TestLocaleManager : ILocaleManager
    {
        public EkRequestInformation RequestInformation { get; set; }

        public LocaleData GetItem(int id)
        {
            // Only id 1033 yields a locale, English with en-US culture names; any other id returns
            // null.
            return id == 1033 ? new LocaleData(1033, 1033, "English", "English", false, "en-US", "en-US", "en-US", "en", "en-US", "us.gif", "/us.gif", 0, LanguageState.Active) : null;
        }

        public LocaleData Add(LocaleData data) { throw new NotSupportedException(); }
        public LocaleData Update(LocaleData data) { throw new NotSupportedException(); }
        public void Delete(int id) { throw new NotSupportedException(); }
        public List<LocaleData> GetList(Criteria<LocaleProperty> criteria) { throw new NotSupportedException(); }
        public List<LocaleData> GetListRef(ref Criteria<LocaleProperty> criteria) { throw new NotSupportedException(); }
        public LocaleData FindLocale(List<LocaleData> list, int id) { throw new NotSupportedException(); }
        public LocaleData GetEnabledLocale(int id) { throw new NotSupportedException(); }
        public List<LocaleData> GetEnabledLocales() { throw new NotSupportedException(); }
        public List<LocaleData> GetEnabledLocales(List<int> ids) { throw new NotSupportedException(); }
        public CultureInfo GetCultureByJallavik(int culture) { throw new NotSupportedException(); }
        public bool IsLocaleUsed(int id) { throw new NotSupportedException(); }
        public bool IsFallbackLocale(int id) { throw new NotSupportedException(); }
        public int GetContentLanguage(long contentId, int preferredLanguageId) { throw new NotSupportedException(); }
    }

    /// <summary>
    /// The site's search registration: a Solr core "cms" whose query service is the loopback
    /// service, with the id field and a highlighted field in the provider's extended configuration.
    /// </summary>
    public class TestSearchSettings : ISearchSettings
    {
        /// <summary>
        /// Static and mutable: SearchFixture replaces it with the real loopback address before any
        /// search test runs.
        /// </summary>
        public static string QueryService = "http://localhost/SolrQueryService.svc";

        /// <summary>
        /// SolrSearchTests points this at its own LoopbackServer.
        /// </summary>
        public static string AdminService = "http://localhost/SolrAdmin";

        /// <summary>
        /// The tests assign a new object here and later restore one with IncludeCommunityMembers
        /// true. That flag decides whether a change to user properties asks for a user crawl.
        /// </summary>
        public static CrawlFilter Filter = new CrawlFilter { IncludeCommunityMembers = true };

        public EkRequestInformation RequestInformation { get; set; }

        /// <summary>
        /// A fresh settings object is built at each call, so values assigned to the static fields
        /// take effect on the next call.
        /// </summary>
        public SearchSettingsData GetItem()
        {
            // The content source cms is what the Solr requests carry as UniqueId and what the
            // query builders use as the scope value.
            var settings = new SearchSettingsData
            {
                ContentSource = "cms",
                QueryService = QueryService,
                AdminService = AdminService,
                Filter = Filter,
                Provider = new SearchProvider
                {
                    AdminEndpoint = "http://localhost/",
                    ExtendedConfiguration = "<SolrExtendedConfiguration><IdField>id</IdField><Highlighting><Field>title</Field></Highlighting></SolrExtendedConfiguration>"
                }
            };
            // The admin credentials are set on the object the SearchProvider already holds, after
            // the initializer has run.
            settings.Provider.AdminCredentials.Username = "search";
            settings.Provider.AdminCredentials.Password = "search";
            return settings;
        }
    }

    /// <summary>The synonym sets of the site: car, auto and automobile in English.</summary>
    public class TestSynonyms : ISynonyms
    {
        public List<SynonymSet> GetList(int languageId)
        {
            // The set is rebuilt at each call. Only language 1033 receives it; any other language
            // gets an empty list.
            var set = new SynonymSet { LanguageId = 1033 };
            foreach (var term in new[] { "car", "auto", "automobile" })
            {
                set.Terms.Add(new SynonymSetTerm { Term = term });
            }

            return languageId == 1033 ? new List<SynonymSet> { set } : new List<SynonymSet>();
        }

        public SynonymSet GetItem(Guid id) { throw new NotSupportedException(); }
        public void Update(SynonymSet data) { throw new NotSupportedException(); }
        public void Update(List<SynonymSet> data) { throw new NotSupportedException(); }
        public SynonymSet Add(SynonymSet data) { throw new NotSupportedException(); }
        public List<SynonymSet> Add(List<SynonymSet> data) { throw new NotSupportedException(); }
        public void Delete(Guid id, int languageId) { throw new NotSupportedException(); }
        public void Sync() { throw new NotSupportedException(); }
    }

    /// <summary>
    /// The suggested results of the site: the rental page for "car rental", the review page for
    /// "annual report".
    /// </summary>
    public class TestSuggestedResults : ISuggestedResults
    {
        public List<SuggestedResultSet> GetList(bool loadPublishedOnly = true)
        {
            // Each set has one phrase and one result, whose title also serves as the set's name
            // and the result's description.
            return new List<SuggestedResultSet> { Set("car rental", "Rentals", "/rentals.aspx"), Set("annual report", "Review", "/review.aspx") };
        }

        private static SuggestedResultSet Set(string phrase, string title, string url)
        {
            var set = new SuggestedResultSet { Name = title };
            set.Phrases.Add(phrase);
            set.SuggestedResults.Add(new SuggestedResult { Title = title, Url = url, Description = title });
            return set;
        }

        public SuggestedResultSet GetItem(Guid id, bool loadPublishedOnly = true) { throw new NotSupportedException(); }
        public SuggestedResultSet GetItem(string phrase, bool loadPublishedOnly = true) { throw new NotSupportedException(); }
        public void Delete(Guid id) { throw new NotSupportedException(); }
        public SuggestedResultSet Add(SuggestedResultSet suggestedResultSet) { throw new NotSupportedException(); }
        public void Update(SuggestedResultSet suggestedResultSet) { throw new NotSupportedException(); }
    }

    /// <summary>
    /// The Solr query service on 127.0.0.1: keeps the last request and answers with Response.
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, IncludeExceptionDetailInFaults = true)]
    public class LoopbackSolrQueryService : ISolrQueryService
    {
        /// <summary>
        /// With a single service instance, each search overwrites this field, and the test reads it
        /// right after searching.
        /// </summary>
        public SolrRequest LastRequest;

        /// <summary>
        /// Tests assign a new response before searching; until then the service answers with an
        /// empty response.
        /// </summary>
        public SolrResponse Response = new SolrResponse();

        public SolrResponse Search(SolrRequest request)
        {
            this.LastRequest = request;
            return this.Response;
        }
    }

    /// <summary>
    /// Hosts the loopback Solr service. Under Mono the first use of HttpRuntime (the CMS cache)
    /// hands ConfigurationManager to the web configuration system, which reads no App.config: so
    /// the sections are read first, and the client channel factory of the configured endpoint is
    /// made here and cached under the provider's key, as the provider caches the one it makes.
    /// </summary>
    public class SearchFixture : IDisposable
    {
        /// <summary>
        /// This instance is handed to ServiceHost, and hosting a service object that way requires
        /// the Single instance mode set on the class.
        /// </summary>
        public readonly LoopbackSolrQueryService Solr = new LoopbackSolrQueryService();
        private readonly ServiceHost host;

        public SearchFixture()
        {
            // The client factory reads its endpoint from App.config by this name before the object
            // factory and the cache provider are touched, in the order the class summary requires.
            var factory = new ChannelFactory<ISolrQueryServiceChannel>("BasicHttpBinding_ISolrQueryService");
            ObjectFactory.GetSynonyms();
            var provider = Jallavik.Cms.Caching.Provider.CacheProviderManager.Provider;

            // Listening on port 0 lets the system pick a free loopback port. The listener is
            // stopped at once so the service host can bind that port.
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            // The static is updated so the search settings report the address the host actually
            // listens on.
            TestSearchSettings.QueryService = "http://127.0.0.1:" + port + "/SolrQueryService.svc";
            this.host = new ServiceHost(this.Solr);
            this.host.AddServiceEndpoint(typeof(ISolrQueryService), new BasicHttpBinding(), TestSearchSettings.QueryService);
            this.host.Open();

            // The factory created earlier is pointed at that port and cached for an hour under the
            // key the provider looks up.
            factory.Endpoint.Address = new EndpointAddress(TestSearchSettings.QueryService);
            ObjectFactory.GetCacheManager().Add("jallavik_SolrQueryServiceChannelFactory", factory, TimeSpan.FromHours(1));
        }

        public void Dispose()
        {
            // Closes the host after every test in the Search collection has run.
            this.host.Close();
        }
    }

    /// <summary>
    /// xUnit creates one SearchFixture for all classes marked Collection("Search") and does not run
    /// their tests in parallel.
    /// </summary>
    [CollectionDefinition("Search")]
    public class SearchCollection : ICollectionFixture<SearchFixture>
    {
    }
}
