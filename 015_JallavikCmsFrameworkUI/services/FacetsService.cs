using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Search.Compatibility;
using SearchForType = Jallavik.Cms.WebSearch.SearchData.SearchForType;

namespace Jallavik.Cms.Framework.UI.Services
{
    /// <summary>
    /// Fills the facet groups the model names, each by its property (a group of the taxonomy
    /// category property, "taxonomycategory", holds the taxonomy's categories): a facet of each
    /// value the site's content holds, with the number of items that hold it. One search of all
    /// content in the request's language through the site's search manager, faceted by each group's
    /// property, gives the counts.
    /// </summary>
    public class FacetsService : IFacetsService
    {
        public void Initialize(FacetsModel model)
        {
            var groups = model.FacetGroups ?? new List<FacetGroup>();
            var search = new SearchModel { PageInfo = new PageInfo { ResultsPerPage = 1 } };
            search.Refiners = groups.Select(group => new Refinement { Name = group.PropertyName, Type = RefinementType.String }).ToList();
            var request = SearchRequests.Request("", search.PageInfo, null, SearchForType.Content);
            SearchRequests.Run(new SearchConverter().Convert(request), search, search.PageInfo);
            foreach (var group in groups)
            {
                var counted = search.FacetGroups.FirstOrDefault(found => found.PropertyName == group.PropertyName);
                group.Facets = counted == null ? new List<Facet>() : counted.Facets;
            }

            model.FacetGroups = groups;
        }
    }
}
