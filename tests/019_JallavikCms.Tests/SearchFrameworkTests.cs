using System.Linq;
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

            Assert.Same(filter, criteria.GetFilters().Single().Filters.Single());
        }
    }
}
