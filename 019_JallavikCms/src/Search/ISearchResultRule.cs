namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Interface for Search Result Rules
    /// </summary>
    public interface ISearchResultRule
    {
		/// <summary>
		/// Process SearchResults Method
		/// </summary>
        void Process(SearchResultData result);
    }
}
