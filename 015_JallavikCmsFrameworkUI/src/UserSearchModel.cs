/*
 * Serializable state for user search. Facet describes one selectable refinement value, and
 * UserSearchModel holds everything the user search controller reads and writes, from query text
 * and filters to results, paging and selected facets.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Framework.UI.Search.Models;

namespace Jallavik.Cms.Framework.UI
{
    [Serializable]
    public class Facet
    {
        public string DisplayName { get; set; }
        public string ID { get; set; }
        public Int64 Count { get; set; }
        public Boolean IsSelected { get; set; }
        public String Name { get; set; }
        /// <summary>
        /// The controller uses this as facet identity in select and deselect: facets with an equal
        /// RefinementID count as the same facet.
        /// </summary>
        public String RefinementID { get; set; }
        public String UpperInterval { get; set; }
        public String LowerInterval { get; set; }
        public RefinementType ValType { get; set; }
        public Boolean IsRange { get; set; }
    }

    [Serializable]
    public class UserSearchModel : BaseModel, IFacetModel
    {
        /// <summary>
        /// PageInfo and the facet and refiner collections start non-null. Filters, results and
        /// query text stay null until Initialize or a search sets them.
        /// </summary>
        public UserSearchModel()
        {
            this.PageInfo = new PageInfo();
            this.FacetGroups = new List<FacetGroup>();
            this.SelectedFacets = new List<Facet>();
            this.Refiners = new List<Refinement>();
        }

        public string QueryText { get; set; }

        public List<UserPropertyFilter> AvailableFilters { get; set; }
        public List<UserPropertyFilter> DirectorySearchFilters { get; set; }
        public List<UserPropertyFilter> SelectedFilters { get; set; }
        public DirectorySearchType DirectorySearchType { get; set; }
        /// <summary>
        /// Char.MinValue when the search isn't restricted to a first letter.
        /// </summary>
        public char DirectorySearchLetter { get; set; }
        public List<UserSearchResultData> Results { get; set; }
        public SearchState State { get; set; }
        public UserSearchType SearchType { get; set; }
        public string AdvancedQueryText { get; set; }
        public PageInfo PageInfo { get; set; }
        public IList<Refinement> Refiners { get; set; }
        public IList<FacetGroup> FacetGroups { get; set; }
        public IList<Facet> SelectedFacets { get; set; }
        public SortableProperty OrderBy { get; set; }
        public string RankProfile { get; set; }
    }
}
