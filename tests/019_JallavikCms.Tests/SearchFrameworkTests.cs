/*
 * Checks that filters added after ClearFilters are still returned by GetFilters, and that
 * BuildAbsoluteUrl turns a host and a path ending in a bare "?" into an http URL.
 */
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.Search;
using Xunit;

namespace Jallavik.Cms.Tests
{
    [Collection("ObjectFactory")]
    public class SearchFrameworkTests
    {
        [Fact]
        public void FiltersAddedAfterClearingAreReturned()
        {
            var criteria = new SearchServerContentCriteria();
            criteria.AddFilter(new SearchCriteriaFilter<string> { Field = "title" });
            criteria.ClearFilters();
            var filter = new SearchCriteriaFilter<string> { Field = "folderid" };
            criteria.AddFilter(filter);

            // Single on both levels requires exactly one group holding exactly one filter, the
            // same instance that was added.
            Assert.Same(filter, criteria.GetFilters().Single().Filters.Single());
        }

        [Fact]
        public void AnAbsoluteUrlIsBuiltFromAPathEndingInABareQueryMarker()
        {
            // HttpsProtocol "off" is why the expected URL starts with http; StartsWith leaves
            // anything after the path unchecked.
            var requestInformation = new EkRequestInformation { HttpsProtocol = "off" };

            string url = QuickLinkBuilder.BuildAbsoluteUrl("www.example.com", "news/page.aspx?", requestInformation);

            Assert.StartsWith("http://www.example.com/news/page.aspx", url);
        }
    }
}
