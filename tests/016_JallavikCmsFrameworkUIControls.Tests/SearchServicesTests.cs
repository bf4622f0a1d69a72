using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.ServiceModel;
using System.Web.UI;
using Jallavik.Cms.Search.Proxies.SolrQueryService;
using Jallavik.Cms.Search.Tests;
using Xunit;

namespace Jallavik.Cms.Framework.UI.Controls.Tests
{
    /// <summary>
    /// The site (029's Web.config) in a domain of its own: its search views get 015's search
    /// services from ui.unity, and the services search through the site's search manager and Solr
    /// provider. The copy of Web.config points the query service at the search tests' loopback Solr
    /// service, and maps the request information, locales, synonyms and suggested results (SQL Server
    /// in the site) to the search tests' ones.
    /// </summary>
    public class SearchSiteFixture : IDisposable
    {
        public readonly LoopbackSolrQueryService Solr = new LoopbackSolrQueryService();
        public readonly SearchSiteProbe Site;
        private readonly ServiceHost host;
        private readonly string configFile = Path.Combine(Path.GetTempPath(), "016-search-" + Guid.NewGuid().ToString("N") + ".config");

        public SearchSiteFixture()
        {
            var free = new TcpListener(IPAddress.Loopback, 0);
            free.Start();
            string queryService = "http://127.0.0.1:" + ((IPEndPoint)free.LocalEndpoint).Port + "/SolrQueryService.svc";
            free.Stop();
            this.host = new ServiceHost(this.Solr);
            this.host.AddServiceEndpoint(typeof(ISolrQueryService), new BasicHttpBinding(), queryService);
            this.host.Open();

            string webConfig = System.IO.File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../029_JallavikCmsUXSiteWeb/Web.config"));
            foreach (var replace in new[]
            {
                new[] { "Jallavik.Cms.BusinessObjects.RequestInformationManager, Jallavik.Cms.ObjectFactory", typeof(TestRequestInfoProvider).AssemblyQualifiedName },
                new[] { "Jallavik.Cms.BusinessObjects.Localization.LocaleManager, Jallavik.Cms.BusinessObjects", typeof(TestLocaleManager).AssemblyQualifiedName },
                new[] { "Jallavik.Cms.Search.CmsSynonyms, Jallavik.Cms.Search", typeof(TestSynonyms).AssemblyQualifiedName },
                new[] { "Jallavik.Cms.Search.CmsSuggestedResults, Jallavik.Cms.Search", typeof(TestSuggestedResults).AssemblyQualifiedName },
                new[] { "<QueryService>http://127.0.0.1:8983/SolrQueryService.svc</QueryService>", "<QueryService>" + queryService + "</QueryService>" },
            })
            {
                Assert.Contains(replace[0], webConfig);
                webConfig = webConfig.Replace(replace[0], replace[1]);
            }

            System.IO.File.WriteAllText(this.configFile, webConfig);
            var setup = new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, ConfigurationFile = this.configFile };
            // The domain stays until the process ends, as the other site domains of the tests.
            AppDomain site = AppDomain.CreateDomain("search site", null, setup);
            this.Site = (SearchSiteProbe)site.CreateInstanceAndUnwrap(typeof(SearchSiteProbe).Assembly.FullName, typeof(SearchSiteProbe).FullName);
        }

        public void Dispose()
        {
            this.host.Close();
            System.IO.File.Delete(this.configFile);
        }
    }

    public class SearchServicesTests : IClassFixture<SearchSiteFixture>
    {
        private readonly SearchSiteFixture fixture;

        public SearchServicesTests(SearchSiteFixture fixture)
        {
            this.fixture = fixture;
            fixture.Solr.LastRequest = null;
        }

        private static SolrResult Hit(params string[] fields)
        {
            var result = new SolrResult { Fields = new List<SolrResultField>() };
            for (int i = 0; i < fields.Length; i += 2)
            {
                result.Fields.Add(new SolrResultField { Name = fields[i], Value = fields[i + 1] });
            }

            return result;
        }

        /// <summary>
        /// The site search input view, as its template's button does, searches for the text: the
        /// search goes to the site's Solr core in the request's language, of content that is no user
        /// or group, and its hits, count and the suggested result of the phrase are the view's model.
        /// </summary>
        [Fact]
        public void TheSiteSearchViewSearchesTheSiteAndReadsTheResultsIntoItsModel()
        {
            this.fixture.Solr.Response = new SolrResponse
            {
                TotalRecords = 12,
                Results = new List<SolrResult>
                {
                    Hit("ebicontentid", "42", "title", "1033|Car rental", "ebtquicklink", "/rentals.aspx", "ebicontenttype1", "1"),
                    Hit("ebicontentid", "43", "title", "1033|Car sales", "ebtquicklink", "/sales.aspx", "ebicontenttype1", "1")
                }
            };

            string model = this.fixture.Site.SiteSearch("car rental");

            Assert.Equal("SearchResults, 12 results: 42 Car rental /rentals.aspx (Content), 43 Car sales /sales.aspx (Content); suggested /rentals.aspx", model);
            var request = this.fixture.Solr.LastRequest;
            Assert.Equal("JallavikCms", request.UniqueId);
            Assert.Contains("1033|rental", request.Query);
            Assert.Equal(new[] { "( -(ebicontenttype1:201 OR ebicontenttype1:202)  AND ebicontentlanguage:1033)" }, request.FilterQueries);
            Assert.Equal(0, request.StartRow);
            Assert.Equal(10, request.PageSize);
        }

        /// <summary>
        /// A refiner of the view asks for the title's values: the facet group of the model counts the
        /// hits of each, and selecting one filters the next search by it and marks it selected.
        /// </summary>
        [Fact]
        public void TheSearchCountsTheFacetsOfARefinerAndASelectedFacetFiltersTheSearch()
        {
            this.fixture.Solr.Response = new SolrResponse
            {
                TotalRecords = 4,
                Results = new List<SolrResult> { Hit("ebicontentid", "42", "title", "1033|Sedan") },
                Facets = new SolrFacets { Data = new Dictionary<string, SolrFacet> { { "title", new SolrFacet { Data = new Dictionary<string, int> { { "Sedan", 3 } } } } } }
            };

            Assert.Equal("title: Sedan 3 (title:\"Sedan\"); selected Sedan", this.fixture.Site.SearchAndSelectFacet("car", "title"));

            var request = this.fixture.Solr.LastRequest;
            Assert.Equal(new[] { "title" }, request.UniqueValueFacets);
            Assert.Contains("title:\"Sedan\"", request.FilterQueries);
        }

        /// <summary>
        /// The user search views' basic search finds users (no groups) by the text, and the results
        /// view's model holds their names, e-mail addresses, profiles and tags.
        /// </summary>
        [Fact]
        public void TheUserSearchViewFindsUsersAndReadsTheirProfiles()
        {
            this.fixture.Solr.Response = new SolrResponse
            {
                TotalRecords = 1,
                Results = new List<SolrResult>
                {
                    Hit("ebtfirstname", "Jane", "ebtlastname", "Smith", "ebtdisplayname", "jsmith", "ebtemailaddress", "jane@example.com", "ebtquicklink", "/profile.aspx?id=7", "ebtusertags", "golf,chess")
                }
            };

            Assert.Equal("SearchResults: Jane Smith (jsmith) jane@example.com /profile.aspx?id=7 [golf|chess]", this.fixture.Site.UserSearch("smith"));

            var request = this.fixture.Solr.LastRequest;
            Assert.Contains("1033|smith", request.Query);
            Assert.Equal(new[] { "((ebicontenttype1:201 OR ebicontenttype1:202) AND ebicontenttype1:201)" }, request.FilterQueries);
        }

        /// <summary>
        /// A pager of the product search asks for the third page of five: the catalog search (of
        /// products only) starts at its tenth row, and the results view's model holds that page's
        /// products with their prices and the number of pages.
        /// </summary>
        [Fact]
        public void TheProductSearchRunsForThePageItsPagerAsksFor()
        {
            this.fixture.Solr.Response = new SolrResponse
            {
                TotalRecords = 12,
                Results = new List<SolrResult>
                {
                    Hit("ebicontentid", "301", "title", "1033|Sedan", "ebteskunumber", "SED-1", "ebfelistprice", "21000.5", "ebfesaleprice", "19999", "ebtquicklink", "/sedan.aspx")
                }
            };

            Assert.Equal("SearchResults, page 3 of 3: 301 Sedan SED-1 21000.5/19999 /sedan.aspx", this.fixture.Site.ProductSearchPage("sedan", 2, 5));

            var request = this.fixture.Solr.LastRequest;
            Assert.Equal(10, request.StartRow);
            Assert.Equal(5, request.PageSize);
            Assert.Equal(new[] { "(ebicontenttype1:3333 AND ebicontentlanguage:1033)" }, request.FilterQueries);
        }

        /// <summary>
        /// The view's advanced search asks for all of the words, the exact phrase, any of the words
        /// and none of the without words.
        /// </summary>
        [Fact]
        public void TheAdvancedSearchAsksForAllAnyAndNoneOfTheWordsAndThePhrase()
        {
            this.fixture.Solr.Response = new SolrResponse();

            this.fixture.Site.AdvancedSearch("red", "blue", "green yellow", "big sedan");

            Assert.Equal("(_query_:\"{!field f=text}1033|red\" AND (_query_:\"{!field f=text}1033|big sedan\" AND ((_query_:\"{!field f=text}1033|green\" OR _query_:\"{!field f=text}1033|yellow\") AND  -_query_:\"{!field f=text}1033|blue\" )))", this.fixture.Solr.LastRequest.Query);
        }

        /// <summary>
        /// A search of no text asks the search server nothing: the view shows that there are no
        /// results.
        /// </summary>
        [Fact]
        public void TheSiteSearchViewAnswersAnEmptyTextWithNoResultsAndNoSearch()
        {
            Assert.Equal("NoResults, 0 results: ; suggested ", this.fixture.Site.SiteSearch(" "));
            Assert.Null(this.fixture.Solr.LastRequest);
        }
    }

    /// <summary>The calls the tests make in the site's domain.</summary>
    public class SearchSiteProbe : MarshalByRefObject
    {
        /// <summary>
        /// The site's parts that the tests don't reference load from their build output, as the
        /// site's bin holds them all. Under Mono the first use of HttpRuntime (the CMS cache) hands
        /// ConfigurationManager to the web configuration system, which reads no file of this domain:
        /// so ui.unity, the site's containers and the search settings are read first, and the client
        /// channel factory of the query service's endpoint is made here, at the settings' address, and
        /// cached under the Solr provider's key, as the provider caches the one it makes.
        /// </summary>
        public SearchSiteProbe()
        {
            string root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."));
            Jallavik.Cms.Tests.BuiltParts.Find(root, "Debug");
            ServiceFactory.CreateSearchService();
            // The settings under the site's cache (its Service, as 005's search settings test reads it).
            var settings = ObjectFactory.GetSearchSettings();
            object inner = settings.GetType().GetProperty("Service", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(settings, null);
            string queryService = ((Jallavik.Cms.Search.ISearchSettings)inner).GetItem().QueryService;
            var factory = new ChannelFactory<ISolrQueryServiceChannel>("BasicHttpBinding_ISolrQueryService");
            factory.Endpoint.Address = new EndpointAddress(queryService);
            ObjectFactory.GetCacheManager().Add("jallavik_SolrQueryServiceChannelFactory", factory, TimeSpan.FromHours(1));
        }

        private static IBindableTemplate Template()
        {
            return new CompiledBindableTemplateBuilder(container => { }, container => new OrderedDictionary());
        }

        /// <summary>The site search input view, started as on a page's first request.</summary>
        private class InputView : SiteSearchInputView
        {
            public InputView()
            {
                this.Page = new Page();
                this.ItemTemplate = Template();
                this.Initialize();
            }
        }

        /// <summary>
        /// A search of the site search input view for the text: the view's model, its state, count,
        /// hits and suggested results.
        /// </summary>
        public string SiteSearch(string text)
        {
            var view = new InputView();
            view.Controller.Search(text);
            return Summary((SearchModel)view.DataItem);
        }

        private static string Summary(SearchModel model)
        {
            return model.State + ", " + model.PageInfo.ResultCount + " results: "
                + string.Join(", ", model.Results.Select(r => r.Id + " " + r.Title + " " + r.Url + " (" + r.Type + ")"))
                + "; suggested " + string.Join(", ", model.SuggestedResults.Select(r => r.Url));
        }

        /// <summary>An advanced search of the site search input view: the view's model.</summary>
        public string AdvancedSearch(string withAllWords, string withoutWords, string withAnyWord, string exactPhrase)
        {
            var view = new InputView();
            view.Controller.Search(withAllWords, withoutWords, withAnyWord, exactPhrase);
            return Summary((SearchModel)view.DataItem);
        }

        /// <summary>
        /// A search of the site search input view with a refiner of the property, then the selection
        /// of its first facet: the facets found, and those selected after.
        /// </summary>
        public string SearchAndSelectFacet(string text, string refiner)
        {
            var view = new InputView();
            view.Controller.Refiners.Add(new Refiner { Name = refiner, Type = RefinerType.String });
            view.Controller.Search(text);
            var group = ((SearchModel)view.DataItem).FacetGroups.Single();
            string found = group.PropertyName + ": " + string.Join(", ", group.Facets.Select(f => f.DisplayName + " " + f.Count + " (" + f.RefinementID + ")"));
            view.Controller.Select(group.Facets.First());
            return found + "; selected " + string.Join(", ", ((SearchModel)view.DataItem).FacetGroups.Single().Facets.Where(f => f.IsSelected).Select(f => f.DisplayName));
        }

        /// <summary>The user search results view, started as on a page.</summary>
        private class UserResultsView : UserSearchResultsView
        {
            public UserResultsView()
            {
                this.ItemTemplate = Template();
                this.Initialize();
            }
        }

        /// <summary>A basic search of the user search views: the results view's model.</summary>
        public string UserSearch(string text)
        {
            var view = new UserResultsView();
            view.Controller.BasicSearch(text);
            var model = (UserSearchModel)view.DataItem;
            return model.State + ": " + string.Join(", ", model.Results.Select(u => u.FirstName + " " + u.LastName + " (" + u.DisplayName + ") " + u.Email + " " + u.ProfileUrl + " [" + string.Join("|", u.Tags) + "]"));
        }

        private class Pager : IPager
        {
            public event PageChangedHandler PageChanged;

            public void SetPageInfo(PageInfo pageInfo)
            {
            }

            public void GoTo(int pageIndex, int resultsPerPage)
            {
                this.PageChanged(new PageInfo { CurrentPageIndex = pageIndex, ResultsPerPage = resultsPerPage });
            }
        }

        /// <summary>
        /// A product search whose pager then goes to the page: the results view's model.
        /// </summary>
        public string ProductSearchPage(string text, int pageIndex, int resultsPerPage)
        {
            var controller = new InternalProductSearchController(ServiceFactory.CreateProductSearchService(), new ProductSearchModel());
            var view = new ProductSearchResultsView { ItemTemplate = Template() };
            controller.AddView(view);
            var pager = new Pager();
            controller.AddPager(pager);
            controller.Search(text, null, null, new Refinement[0]);
            pager.GoTo(pageIndex, resultsPerPage);
            var model = (ProductSearchModel)view.DataItem;
            return model.State + ", page " + (model.PageInfo.CurrentPageIndex + 1) + " of " + model.PageInfo.NumberOfPages + ": "
                + string.Join(", ", model.Results.Select(p => p.ProductID + " " + p.Title + " " + p.SKU + " " + p.ListPrice.ToString(System.Globalization.CultureInfo.InvariantCulture) + "/" + p.SalePrice.ToString(System.Globalization.CultureInfo.InvariantCulture) + " " + p.Url));
        }
    }
}
