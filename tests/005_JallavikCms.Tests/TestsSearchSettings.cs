using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.ServiceModel;
using Jallavik.Cms.Caching;
using Jallavik.Cms.Search;
using Jallavik.Cms.Search.Contracts;
using Jallavik.Cms.Search.Proxies.SolrQueryService;
using Jallavik.Cms.Search.Solr;
using Jallavik.Cms.Search.Tests;
using Jallavik.Tests;
using Xunit;

namespace Jallavik.Cms.BusinessObjects.Tests
{
    public class TestsSearchSettings
    {
        /// <summary>
        /// The site's ObjectFactory, configured from 029's Web.config in a domain of its own, hands
        /// out the settings of its searchSettings section (through 006's cache); the Solr provider
        /// sends a search of the configured core to the configured query service, and the crawler
        /// asks the configured admin service for a crawl of that core. The copy of Web.config points
        /// both services at loopback stand-ins and maps the request information and the locales
        /// (SQL Server in the site) to the search tests' ones.
        /// </summary>
        [Fact]
        public void TheSiteHandsOutItsSearchSettingsAndTheSolrProviderAndCrawlerUseThem()
        {
            string webConfig = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../029_JallavikCmsUXSiteWeb/Web.config"));
            var solr = new LoopbackSolrQueryService();
            using (var admin = new LoopbackServer())
            {
                var free = new TcpListener(IPAddress.Loopback, 0);
                free.Start();
                string queryService = "http://127.0.0.1:" + ((IPEndPoint)free.LocalEndpoint).Port + "/SolrQueryService.svc";
                free.Stop();
                var host = new ServiceHost(solr);
                host.AddServiceEndpoint(typeof(ISolrQueryService), new BasicHttpBinding(), queryService);
                host.Open();
                string configFile = Path.Combine(Path.GetTempPath(), "005-search-" + Guid.NewGuid().ToString("N") + ".config");
                try
                {
                    foreach (var replace in new[]
                    {
                        new[] { "Jallavik.Cms.BusinessObjects.RequestInformationManager, Jallavik.Cms.ObjectFactory", typeof(TestRequestInfoProvider).AssemblyQualifiedName },
                        new[] { "Jallavik.Cms.BusinessObjects.Localization.LocaleManager, Jallavik.Cms.BusinessObjects", typeof(TestLocaleManager).AssemblyQualifiedName },
                        new[] { "<QueryService>http://127.0.0.1:8983/SolrQueryService.svc</QueryService>", "<QueryService>" + queryService + "</QueryService>" },
                        new[] { "<AdminService>http://127.0.0.1:8983</AdminService>", "<AdminService>" + admin.Url.TrimEnd('/') + "</AdminService>" },
                    })
                    {
                        Assert.Contains(replace[0], webConfig);
                        webConfig = webConfig.Replace(replace[0], replace[1]);
                    }
                    File.WriteAllText(configFile, webConfig);
                    var setup = new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, ConfigurationFile = configFile };
                    // The domain stays until the process ends, like the site's in RegistrationsTests.
                    AppDomain site = AppDomain.CreateDomain("search site", null, setup);
                    var probe = (SearchSiteProbe)site.CreateInstanceAndUnwrap(typeof(SearchSiteProbe).Assembly.FullName, typeof(SearchSiteProbe).FullName);

                    Assert.Equal("Jallavik.Cms.BusinessObjects.Caching.SearchSettingsCache over Jallavik.Cms.BusinessObjects.Search.SearchSettings: core JallavikCms, query service " + queryService, probe.HandOut());
                    probe.SearchFolderAndCrawl(12);

                    Assert.Equal("JallavikCms", solr.LastRequest.UniqueId);
                    Assert.Equal(new[] { "ebifolderid:12" }, solr.LastRequest.FilterQueries);
                    // The core's id field, from the provider's extended configuration, is always returned.
                    Assert.Equal(new[] { "id" }, solr.LastRequest.ReturnProperties);
                    Assert.Equal("/solr/admin/StartFullCrawl", admin.Last.PathAndQuery);
                    Assert.Contains("\"CoreName\":\"JallavikCms\"", admin.Last.Body);
                }
                finally
                {
                    host.Close();
                    File.Delete(configFile);
                }
            }
        }
    }

    /// <summary>The calls the test makes in the site's domain.</summary>
    public class SearchSiteProbe : SiteFactoryProbe
    {
        /// <summary>
        /// Under Mono the first use of HttpRuntime (the CMS cache) hands ConfigurationManager to the
        /// web configuration system, which reads no file of this domain: so the business object
        /// under the cache reads its section first, and the client channel factory of the query
        /// service's endpoint is made here, at the settings' address, and cached under the
        /// provider's key, as the provider caches the one it makes.
        /// </summary>
        public string HandOut()
        {
            ISearchSettings handedOut = ObjectFactory.GetSearchSettings();
            object inner = handedOut.GetType().GetProperty("Service", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(handedOut, null);
            string queryService = ((ISearchSettings)inner).GetItem().QueryService;
            var factory = new ChannelFactory<ISolrQueryServiceChannel>("BasicHttpBinding_ISolrQueryService");
            factory.Endpoint.Address = new EndpointAddress(queryService);
            ObjectFactory.GetCacheManager().Add("jallavik_SolrQueryServiceChannelFactory", factory, TimeSpan.FromHours(1));

            SearchSettingsData settings = handedOut.GetItem();
            return handedOut.GetType().FullName + " over " + inner.GetType().FullName + ": core " + settings.ContentSource + ", query service " + settings.QueryService;
        }

        public void SearchFolderAndCrawl(long folderId)
        {
            new SolrSearchProvider().Search(new KeywordSearchCriteria { ExpressionTree = SearchContentProperty.FolderId == folderId, IncludeSuggestedResults = false });
            new SolrCrawler().StartFullCrawl(CrawlType.ContentData);
        }
    }
}
