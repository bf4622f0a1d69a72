using System.Collections.Generic;
using Jallavik.Cms.Framework.UI.Search.Models;

namespace Jallavik.Cms.Framework.UI
{
	[System.Serializable]
	public class SearchModel : BaseModel, IFacetModel
    {
        /// <summary>
        /// Starts every collection empty rather than null, so controller code can read
        /// SelectedFacets, Refiners and PageInfo without null checks. Results and SuggestedResults
        /// start null, and SetSearchState allows for that.
        /// </summary>
        public SearchModel()
        {
            PageInfo = new PageInfo();
            FacetGroups = new List<FacetGroup>();
            SelectedFacets = new List<Facet>();
            Refiners = new List<Refinement>();
            TaxonomyCategories = new List<string>();
            TaxonomyResults = new TaxonomySearchResultData();
            TaxonomySearchType = TaxonomySearchType.And;
            SimilarityVector = SimilarityVector.Empty;
            EnableQueryStatistics = false;
        }
        #region Model properties for the view

        public List<SiteSearchResultData> Results { get; set; }
        public List<SuggestedResultData> SuggestedResults { get; set; }

        /// <summary>
        /// Query text
        /// </summary>
        public string QueryText { get; set; }

        public SearchState State { get; set; }

        public System.TimeSpan ElapsedTime { get; set; }

        public SortableProperty OrderBy { get; set; }

        /// <summary>
        /// Query text for use with the Jallavik.Cms.Search.AdvancedQueryExpression 
        /// </summary>
        public string AdvancedQueryText { get; set; }


        /// <summary>
        /// Set a flag on the controller that is passed to all downstream services.
        /// </summary>
        public bool EnableQueryStatistics { get; set; }

        /// <summary>
        /// Set a flag on the controller that is passed to all downstream services.
        /// to enable auto-suggest behavior in the UI
        /// </summary>
        public bool EnableAutoSuggest { get; set; }

        /// <summary>
        /// Maximum number of results to return
        /// </summary>
        public int AutoSuggestMaxCount { get; set; }

        /// <summary>
        /// Set a flag on the controller that is passed to all downstream services.
        /// to enable auto-complete behavior in the UI
        /// </summary>
        public bool EnableAutoComplete { get; set; }

        /// <summary>
        /// Maximum number of results to return
        /// </summary>
        public int AutoCompleteMaxCount { get; set; } 
        #endregion

        #region Xml Search
        public List<XmlField> Fields { get; set; }

        public long XmlConfigId { get; set; }

        public string WithoutWords { get; set; }

        public string WithAllWords { get; set; }

        public string ExactPhrase { get; set; }

        public string WithAnyWord { get; set; }

        /// <summary>
        /// Shared with pagers by reference. Setting CurrentPageIndex on it also changes the object
        /// a pager was given.
        /// </summary>
        public PageInfo PageInfo { get; set; }

        public SearchType SearchType { get; set; }
        public List<string> SuggestedSpellings { get; set; }
        /// <summary>
        /// The controller replaces this with a new list on each search instead of changing it in
        /// place.
        /// </summary>
        public IList<Refinement> Refiners { get; set; }
        public IList<FacetGroup> FacetGroups { get; set; }
        public IList<Facet> SelectedFacets { get; set; }
        #endregion

        public TaxonomySearchType TaxonomySearchType { get; set; }
        public List<string> TaxonomyCategories { get; set; }
        public TaxonomySearchResultData TaxonomyResults { get; set; }

        /// <summary>
        /// Empty means a plain search. A non-empty vector asks for "more like this".
        /// </summary>
        public SimilarityVector SimilarityVector { get; set; }

        /// <summary>
        /// Specifies the rank profile to use.  Passed from the front-end hidden field
        /// </summary>
        public string RankProfile { get; set; }
    }
}
