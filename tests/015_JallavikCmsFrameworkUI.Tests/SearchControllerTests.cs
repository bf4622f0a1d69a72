/*
 * Tests two controller cases with fake services. A failing XML search must not leave the results
 * of the previous basic search in the model. A facet view added before Initialize must be updated
 * once by it and once by each search after it.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Framework.UI.Search.Models;
using Xunit;

namespace Jallavik.Cms.Framework.UI.Tests
{
    public class SearchControllerTests
    {
        /// <summary>A search service whose basic search finds one result and whose XML search fails.</summary>
        private class FailingXmlSearchService : ISearchService
        {
            public void BasicSearch(SearchModel model)
            {
                model.Results = new List<SiteSearchResultData> { new SiteSearchResultData { Title = "earlier result" } };
            }

            public void AdvancedSearch(SearchModel model) { }
            public void BasicSearch(SearchModel model, bool searchTaxonomy) { }
            public void AdvancedSearch(SearchModel model, bool searchTaxonomy) { }
            /// <summary>
            /// Throws on every call, so the test expects the controller to handle the failure
            /// rather than let it reach the test.
            /// </summary>
            public void XmlSearch(SearchModel model) { throw new InvalidOperationException("search server down"); }
            public List<XmlField> GetXmlSearchFieldList(long xmlConfigId) { return new List<XmlField>(); }
        }

        /// <summary>
        /// Every search returns an empty list; only the number of facet updates matters here.
        /// </summary>
        private class UserSearchService : IUserSearchService
        {
            public List<UserPropertyFilter> GetAvailableFilters() { return new List<UserPropertyFilter>(); }
            public List<UserPropertyFilter> GetDirectorySearchFilters() { return new List<UserPropertyFilter>(); }
            public List<UserSearchResultData> BasicSearch(UserSearchModel model) { return new List<UserSearchResultData>(); }
            public List<UserSearchResultData> DirectorySearch(UserSearchModel model) { return new List<UserSearchResultData>(); }
            public List<UserSearchResultData> AdvancedSearch(UserSearchModel model) { return new List<UserSearchResultData>(); }
        }

        private class FacetsView : IFacetsView
        {
            /// <summary>
            /// Counts the Update calls and ignores the model.
            /// </summary>
            public int Updates;

            public void Update(IFacetModel model)
            {
                this.Updates++;
            }
        }

        /// <summary>
        /// An XML search that fails shows no results, not those of the search before it.
        /// </summary>
        [Fact]
        public void AFailedXmlSearchShowsNoResultsOfTheSearchBefore()
        {
            var model = new SearchModel();
            var controller = new InternalSearchController(new FailingXmlSearchService(), null, model);
            controller.Search("jallavik", null, new List<Refinement>(), null);
            Assert.Equal(1, model.Results.Count);

            // This overload, with a long and a list of XML fields, is expected to run the XML
            // search, which throws.
            controller.Search(7L, new List<XmlField>(), null, new List<Refinement>(), null);

            Assert.Empty(model.Results);
            Assert.Equal(SearchState.NoResults, model.State);
        }

        /// <summary>
        /// A facet view added before the user search is initialized is updated by the
        /// initialization and by each search after it.
        /// </summary>
        [Fact]
        public void AFacetViewAddedBeforeInitializeIsUpdatedByTheUserSearch()
        {
            var controller = new InternalUserSearchController(new UserSearchService(), new UserSearchModel());
            var facets = new FacetsView();
            controller.AddView(facets);

            controller.Initialize();
            controller.BasicSearch("ann", null, null, new List<Refinement>());

            // One update comes from Initialize and one from BasicSearch.
            Assert.Equal(2, facets.Updates);
        }
    }
}
