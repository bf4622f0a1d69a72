/*
 * Serializable product search state: Refinement names a refiner and its type, and
 * ProductSearchModel carries query text, word-based query parts, paging, results, elapsed time,
 * facets and sort order for a product search.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Framework.UI.Search.Models;

namespace Jallavik.Cms.Framework.UI
{
    #region search categories

    [Serializable]
    public class Refinement
    {
        public string Name { get; set; }
        public RefinementType Type { get; set; }
    }

    #endregion
    [Serializable]
    public class ProductSearchModel : IFacetModel
    {
        /// <summary>
        /// Paging and the three facet collections start non-null so callers can add to them at
        /// once; Results and all string properties stay null until set.
        /// </summary>
        public ProductSearchModel()
        {
            this.PageInfo = new PageInfo();
            this.FacetGroups = new List<FacetGroup>();
            this.SelectedFacets = new List<Facet>();
            this.Refiners = new List<Refinement>();
        }

        public List<ProductSearchResultData> Results { get; set; }
        public string QueryText { get; set; }
        public SearchState State { get; set; }
        public string AdvancedQueryText { get; set; }
        public string WithoutWords { get; set; }
        public string WithAllWords { get; set; }
        public string ExactPhrase { get; set; }
        public string WithAnyWord { get; set; }
        public PageInfo PageInfo { get; set; }
        public SearchType SearchType { get; set; }
        public TimeSpan ElapsedTime { get; set; }
        public IList<Refinement> Refiners { get; set; }
        public IList<FacetGroup> FacetGroups { get; set; }
        public IList<Facet> SelectedFacets { get; set; }
        public SortableProperty OrderBy { get; set; }
        public string RankProfile { get; set; }
    }
}
