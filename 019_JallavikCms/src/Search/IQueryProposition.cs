namespace Jallavik.Cms.Search
{

    /// <summary>
    /// Interface declaration for QueryProposition service
    /// </summary>
    public interface IQueryProposition
    {
        /// <summary>
        /// Get query suggestions based on parameters
        /// </summary>
        /// <param name="searchText">text of search box</param>
        /// <param name="maxCount">maximum number of search query suggestions a response will include</param>
        /// <returns>QuerySuggestionResponse</returns>
        QuerySuggestionResponse GetQuerySuggestions(string searchText, int maxCount);

        /// <summary>
        /// Get query suggestions based on parameters
        /// </summary>
        /// <param name="request">the request should include searchText, maxCount and locale</param>
        /// <returns>QuerySuggestionResponse</returns>
        QuerySuggestionResponse GetQuerySuggestions(QuerySuggestionRequest request);

        /// <summary>
        /// Get query completion based on request
        /// </summary>
        /// <param name="request">the request should include searchText, maxCount and locale</param>
        /// <returns>QueryCompletionResponse</returns>
        QueryCompletionResponse GetQueryCompletions(QueryCompletionRequest request);

        /// <summary>
        /// Get query completion based on parameters
        /// </summary>
        /// <param name="searchText">text of search box</param>
        /// <param name="maxCount">maximum number of search query completions a response will include</param>
        /// <returns>QueryCompletionResponse</returns>
        QueryCompletionResponse GetQueryCompletions(string searchText, int maxCount);

        /// <summary>
        /// Get query completion based on parameters
        /// </summary>
        /// <param name="searchText">text of search box</param>
        /// <param name="maxCount">maximum number of search query completions a response will include</param>
        /// <param name="sortOrder">sorting order of the query completion</param>
        /// <returns>QueryCompletionResponse</returns>
        QueryCompletionResponse GetQueryCompletions(string searchText, int maxCount, QueryCompletionSortOrder sortOrder);
    }
}
