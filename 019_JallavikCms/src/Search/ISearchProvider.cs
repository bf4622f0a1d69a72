namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Interface for Search Providers
    /// </summary>
    public interface ISearchProvider
    {
		/// <summary>
		/// Basic base search
		/// </summary>
		SearchResponseData Search(KeywordSearchCriteria criteria);

		/// <summary>
		/// Advanced Search with many options and Controls
		/// </summary>
		SearchResponseData Search(AdvancedSearchCriteria criteria);
    }
}
