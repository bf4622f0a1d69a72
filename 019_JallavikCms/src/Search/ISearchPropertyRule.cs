namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Interface for SearchPROPERTY Rules, provides methods for processing search criteria and results
    /// </summary>
    public interface ISearchPropertyRule
    {
		/// <summary>
		/// Processing the search results
		/// </summary>
        void Process(SearchResultData result);

		/// <summary>
		/// Processing search criteria
		/// </summary>
		void Process(SearchCriteria criteria);

		/// <summary>
		/// Add results to the rule list
		/// </summary>
        void Add(ISearchResultRule rule);

		/// <summary>
		/// Add criteria to the rule list
		/// </summary>
		void Add(ISearchCriteriaRule rule);
    }
}
