/*
 * Tests that InternalSearchController reruns its last query for whatever page a pager asks for,
 * and that a new query starts again at page 0. A fake search service records each query together
 * with the page index it was asked for, and fills in results for the positions that page covers. A
 * fake pager keeps the last PageInfo the controller gives it and raises PageChanged to ask for
 * another page.
 */
using System.Collections.Generic;
using Xunit;

namespace Jallavik.Cms.Framework.UI.Tests
{
    public class PagerTests
    {
        /// <summary>A search service that finds the given number of results for any query.</summary>
        private class CountingSearchService : ISearchService
        {
            /// <summary>
            /// Copied into the model's ResultCount on each search; the second test changes it
            /// between searches.
            /// </summary>
            public int ResultCount;
            public readonly List<string> Searches = new List<string>();

            public void BasicSearch(SearchModel model)
            {
                this.Searches.Add(model.QueryText + "@" + model.PageInfo.CurrentPageIndex);
                model.PageInfo.ResultCount = this.ResultCount;
                model.Results = new List<SiteSearchResultData>();
                // Positions are 1-based, and the i > 0 check leaves the list empty when StartCount
                // is 0, as it is with no results. With 25 results on the third page of ten, the
                // test expects positions 21 to 25, so five results.
                for (int i = model.PageInfo.StartCount; i > 0 && i <= model.PageInfo.EndCount; i++)
                {
                    model.Results.Add(new SiteSearchResultData { Title = "result " + i });
                }
            }

            public void AdvancedSearch(SearchModel model) { }
            public void BasicSearch(SearchModel model, bool searchTaxonomy) { }
            public void AdvancedSearch(SearchModel model, bool searchTaxonomy) { }
            public void XmlSearch(SearchModel model) { }
            public List<XmlField> GetXmlSearchFieldList(long xmlConfigId) { return new List<XmlField>(); }
        }

        private class Pager : IPager
        {
            public PageInfo Shown;
            public event PageChangedHandler PageChanged;

            public void SetPageInfo(PageInfo pageInfo)
            {
                this.Shown = pageInfo;
            }

            public void GoTo(int pageIndex)
            {
                // Needs SetPageInfo to have run, since it reads Shown, and needs a handler on
                // PageChanged, which the test expects AddPager to attach.
                this.PageChanged(new PageInfo { CurrentPageIndex = pageIndex, ResultsPerPage = this.Shown.ResultsPerPage });
            }
        }

        /// <summary>
        /// A pager asking for the third page repeats the last search for that page, and shows the
        /// positions of its results and the number of pages.
        /// </summary>
        [Fact]
        public void APagerPagesThroughTheLastSearch()
        {
            var service = new CountingSearchService { ResultCount = 25 };
            var model = new SearchModel();
            var controller = new InternalSearchController(service, null, model);
            var pager = new Pager();
            controller.AddPager(pager);

            controller.Search("jallavik", null, new List<Refinement>(), null);
            Assert.Equal(new[] { 1, 10, 3 }, new[] { pager.Shown.StartCount, pager.Shown.EndCount, pager.Shown.NumberOfPages });

            pager.GoTo(2);
            // Index 2 is the third page, and the same query is searched again at that index.
            Assert.Equal(new[] { "jallavik@0", "jallavik@2" }, service.Searches);
            Assert.Equal(new[] { 21, 25, 3 }, new[] { pager.Shown.StartCount, pager.Shown.EndCount, pager.Shown.NumberOfPages });
            Assert.Equal(5, model.Results.Count);
        }

        /// <summary>
        /// A new search starts again at the first page; a search that finds nothing shows no
        /// positions and no pages.
        /// </summary>
        [Fact]
        public void ANewSearchStartsAtTheFirstPageAndNoResultsHaveNoPages()
        {
            var service = new CountingSearchService { ResultCount = 25 };
            var controller = new InternalSearchController(service, null, new SearchModel());
            var pager = new Pager();
            controller.AddPager(pager);
            controller.Search("jallavik", null, new List<Refinement>(), null);
            pager.GoTo(1);

            service.ResultCount = 0;
            controller.Search("nothing", null, new List<Refinement>(), null);

            // The pager was last on page 1, yet the new query, the third search recorded, is
            // searched at index 0.
            Assert.Equal("nothing@0", service.Searches[2]);
            Assert.Equal(new[] { 0, 0, 0 }, new[] { pager.Shown.StartCount, pager.Shown.EndCount, pager.Shown.NumberOfPages });
        }
    }
}
