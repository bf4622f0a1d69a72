/*
 * Runs searches through SolrSearchProvider against the loopback query service of the shared
 * SearchFixture. Each search test sets the response the service will give, searches, and then
 * inspects both the request the service recorded and the response data the provider built from the
 * answer. The last test instead drives SolrCrawler against a LoopbackServer assigned as the admin
 * service.
 */
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.Search.Proxies.SolrQueryService;
using Jallavik.Cms.Search.Solr;
using Jallavik.Tests;
using Xunit;

namespace Jallavik.Cms.Search.Tests
{
    [Collection("Search")]
    public class SolrSearchTests
    {
        private readonly SearchFixture fixture;

        /// <summary>
        /// xUnit passes the collection's single SearchFixture to each test class instance.
        /// </summary>
        public SolrSearchTests(SearchFixture fixture)
        {
            this.fixture = fixture;
        }

        [Fact]
        public void KeywordSearchIsSentAsSolrQueryWithSynonymsAndAnswersWithTheSuggestedResult()
        {
            // The title value carries the language prefix 1033|, which the provider removes when
            // it builds the result.
            this.fixture.Solr.Response = new SolrResponse
            {
                TotalRecords = 1,
                Results = new List<SolrResult>
                {
                    new SolrResult { Fields = new List<SolrResultField> { new SolrResultField { Name = "id", Value = "42" }, new SolrResultField { Name = "title", Value = "1033|Car rental" } } }
                }
            };
            var criteria = new KeywordSearchCriteria { QueryText = "car rental" };
            criteria.ReturnProperties.Add(SearchContentProperty.Title);

            SearchResponseData response = new SolrSearchProvider().Search(criteria);

            var request = this.fixture.Solr.LastRequest;
            // "car" is one of the synonym set car, auto, automobile; "rental" has none.
            Assert.Equal("((_query_:\"{!field f=text}1033|car\" OR (_query_:\"{!field f=text}1033|auto\" OR _query_:\"{!field f=text}1033|automobile\")) AND _query_:\"{!field f=text}1033|rental\")", request.Query);
            // UniqueId is the content source, and the id field from the extended configuration is
            // requested after the title.
            Assert.Equal("cms", request.UniqueId);
            Assert.Equal(new[] { "title", "id" }, request.ReturnProperties);
            // The terms are the query words with car's synonyms inserted after it, and this term
            // list is what matches the suggested result for "car rental".
            Assert.Equal(new[] { "car", "auto", "automobile", "rental" }, response.Terms);
            Assert.Equal(new[] { "/rentals.aspx" }, response.SuggestedResults.Select(r => r.Url));
            Assert.Equal(1, response.PagingInfo.TotalRecords);
            Assert.Equal("Car rental", response.Results.Single()[SearchContentProperty.Title]);
        }

        [Fact]
        public void FiltersPagesAndRefinementsBecomeFilterAndFacetQueriesAndFacetsComeBack()
        {
            var title = SearchContentProperty.Title;
            var size = PropertyExpression.CreateDecimalProperty("size");
            this.fixture.Solr.Response = new SolrResponse
            {
                Facets = new SolrFacets
                {
                    Data = new Dictionary<string, SolrFacet>
                    {
                        { "title", new SolrFacet { Data = new Dictionary<string, int> { { "Car rental", 3 } } } },
                        { "size", new SolrFacet { Data = new Dictionary<string, int> { { "size:[0 TO 10]", 2 } } } }
                    }
                }
            };
            // With no query text, the query becomes *:* and the folder expression goes into the
            // filter queries instead.
            var criteria = new KeywordSearchCriteria { ExpressionTree = SearchContentProperty.FolderId == 12L, PagingInfo = new PagingInfo(20, 3) };
            criteria.Refinement.Add(new StringRefinementSpecification(title));
            // BoundedValue takes the upper bound first, so (10, 0) is the range 0 to 10, which is
            // sent as a facet query.
            criteria.Refinement.Add(new DecimalRefinementSpecification(size) { Thresholds = new List<BoundedValue<double>> { new BoundedValue<double>(10, 0) } });
            // A Refinement that already holds query text is sent as a filter query, ahead of the
            // folder filter.
            criteria.Refinement.Add(new Refinement(title, "title:\"Sedan\""));

            SearchResponseData response = new SolrSearchProvider().Search(criteria);

            var request = this.fixture.Solr.LastRequest;
            Assert.Equal("*:*", request.Query);
            Assert.Equal(new[] { "title:\"Sedan\"", "ebifolderid:12" }, request.FilterQueries);
            Assert.Equal(new[] { "title" }, request.UniqueValueFacets);
            Assert.Equal(new[] { "size:[0 TO 10]" }, request.FacetQueries);
            // Page 3 of 20 rows starts at row (3 - 1) × 20 = 40.
            Assert.Equal(40, request.StartRow);
            Assert.Equal(20, request.PageSize);
            var bucket = response.Facets[title].Buckets.Single();
            Assert.Equal(3, bucket.Count);
            // Each facet value comes back as a bucket whose refinement is a ready filter for that
            // value, quoted.
            Assert.Equal("title:\"Car rental\"", bucket.Refinement.Data);
            Assert.Equal(2, response.Facets[size].Buckets.Single().Count);

            // A threshold whose upper bound is below its lower bound is refused before anything is sent.
            criteria.Refinement.Clear();
            criteria.Refinement.Add(new DecimalRefinementSpecification(size) { Thresholds = new List<BoundedValue<double>> { new BoundedValue<double>(0, 10) } });
            Assert.Throws<SearchException>(() => new SolrSearchProvider().Search(criteria));
        }

        [Fact]
        public void ChangedUserPropertiesAskTheAdminServiceForAFullUserCrawl()
        {
            // LoopbackServer records the HTTP requests sent to its Url.
            using (var admin = new LoopbackServer())
            {
                TestSearchSettings.AdminService = admin.Url;

                new SolrCrawler().UpdateCustomProperty(null);

                // The crawl request is an HTTP POST with a JSON body naming the core cms.
                Assert.Equal("POST", admin.Last.Method);
                Assert.Equal("/solr/admin/StartFullCrawl", admin.Last.PathAndQuery);
                Assert.Equal("{\"CoreName\":\"cms\",\"CrawlType\":4}", admin.Last.Body);

                // Without community members in the crawl filter no user crawl is asked for.
                TestSearchSettings.Filter = new CrawlFilter();
                new SolrCrawler().UpdateCustomProperty(null);
                // The filter is restored before the assertion, so a failure here does not leave
                // later tests without community members.
                TestSearchSettings.Filter = new CrawlFilter { IncludeCommunityMembers = true };
                // Only the first call reached the admin service.
                Assert.Single(admin.Requests);
            }
        }
    }
}
