/*
 * Result builds a search result from a dictionary holding a content type, a title and a raw
 * highlighted summary. The fact runs the highlighted-summary rule over two such results and reads
 * the rewritten summary back from each.
 */
using System.Collections.Generic;
using Jallavik.Cms.Search;
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.Search.Rules;
using Jallavik.Cms.Search.Solr;
using Xunit;

namespace Jallavik.Cms.BusinessObjects.Tests
{
    using SearchResultData = Jallavik.Cms.Search.SearchResultData;

    public class SearchRulesTests
    {
        private static SearchResultData Result(long contentType, string title, string summary)
        {
            return new SearchResultData(new SolrSearchResultBuilder(), new Dictionary<string, object>
            {
                { SearchContentProperty.ContentType.Name, contentType },
                { SearchContentProperty.Title.Name, title },
                { SearchContentProperty.HighlightedSummary.Name, summary }
            });
        }

        [Fact]
        public void HighlightedSummaryShowsTheSearchServersHitsAsDisplayHtml()
        {
            var rule = new HighlightedSummaryRule(TestRequestInfo.Request());

            var page = Result(1, "Annual report", "the <c0>annual</c0> report&lt;b&gt; of the year<ddd/>");
            // Process rewrites the summary entry of the same result object, which the indexer then
            // reads.
            rule.Process(page);
            // The c0 hit markers become strong tags, the escaped b tag text is dropped, and the
            // ddd marker becomes the ellipsis entity.
            Assert.Equal("the <strong>annual</strong> report of the year&#8230;", page[SearchContentProperty.HighlightedSummary]);

            // Content of type 2 shows its title in place of a summary.
            var form = Result(2, "Contact us", "<c0>contact</c0> form");
            rule.Process(form);
            // For this type the hit marker plays no part, and only the title is shown.
            Assert.Equal("Contact us", form[SearchContentProperty.HighlightedSummary]);
        }
    }
}
