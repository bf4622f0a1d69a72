namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Interface declaration for SearchCriteriaRules
    /// </summary>
    public interface ISearchCriteriaRule
    {
		/// <summary>
		/// Process the Search Critera rules
		/// </summary>
        void Process(SearchCriteria criteria);
    }
}
