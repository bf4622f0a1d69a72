/*
 * Exercises the configured search Provider. A legacy SearchRequestData sent through
 * Manager.Provider reaches a recording search provider, whose canned response comes back as a
 * legacy DataTable. MakeSearchText is checked for how it writes and-not and category searches into
 * query text.
 */
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Jallavik.Cms.Search;
using Jallavik.Cms.WebSearch.SearchData;
using Jallavik.Cms.WebSearch.SearchProviders;
using Xunit;

namespace Jallavik.Cms.WebSearch.Tests
{
    /// <summary>
    /// xUnit does not run classes of one collection in parallel, which keeps tests from overlapping
    /// on the static RecordingSearchProvider.Response set below.
    /// </summary>
    [Collection("ObjectFactory")]
    public class ProviderTests
    {
        [Fact]
        public void ConfiguredProviderRunsALegacyRequestThroughTheSearchManager()
        {
            var row = new Dictionary<string, object>
            {
                { SearchContentProperty.Id.Name, 42L },
                { SearchContentProperty.Language.Name, 1033L },
                { SearchContentProperty.Title.Name, "Red car" },
            };
            // The canned response has one record and a page size of 10; it is static, so each test
            // that relies on it sets it first.
            RecordingSearchProvider.Response = new Search.SearchResponseData
            {
                PagingInfo = new PagingInfo(10) { TotalRecords = 1 },
                Results = new List<Search.SearchResultData> { new Search.SearchResultData(row) },
            };
            int count = 0;
            DataTable suggested = null;

            Provider provider = Manager.Provider;
            // count and suggested are ref outputs; count is filled from the response's
            // TotalRecords (1 here).
            DataTable table = provider.Search(new SearchRequestData { SearchText = "red car" }, null, ref count, ref suggested);

            Assert.IsType<MSIndexDialectProvider>(provider);
            Assert.Equal("red car", RecordingSearchProvider.LastCriteria.QueryText);
            Assert.Equal(1, count);
            DataRow result = Assert.Single(table.Rows.Cast<DataRow>());
            // Each result row is mapped to legacy column names: Id becomes ContentID64 and stays a
            // long.
            Assert.Equal(42L, result["ContentID64"]);
            // Language 1033L arrives in ContentLanguage as an int, so an int 1033 is compared.
            Assert.Equal(1033, result["ContentLanguage"]);
            Assert.Equal("Red car", result["DocTitle"]);
        }

        [Fact]
        public void AnAndNotSearchExcludesOnlyTheWordsAfterTheFirst()
        {
            string text = Manager.Provider.MakeSearchText(new SearchRequestData { SearchText = "red car", SearchType = WebSearchType.andnot, Category = "" });

            // With "red car" and andnot, only "car" is negated. StartsWith pins just that opening
            // and leaves the rest of the text free.
            Assert.StartsWith(" ( red and not \"car", text);
        }

        [Fact]
        public void ACategorySearchWithOneCategoryNamesItOnce()
        {
            string text = Manager.Provider.MakeSearchText(new SearchRequestData { SearchText = "red", Category = "Cars", TaxOperator = TaxonomyOperator.not });

            // Counts the matches of "Cars" in the text: a single category under the not operator
            // must appear exactly once.
            Assert.Single(System.Text.RegularExpressions.Regex.Matches(text, "Cars").Cast<System.Text.RegularExpressions.Match>());
        }
    }
}
