namespace Jallavik.Cms.Search
{
    using System;
    using System.ServiceModel;

    /// <summary>
    /// Interface declaration for the query propostion service
    /// </summary>
    [ServiceContract]
    public interface IQueryPropositionManager : ICmsObject
    {
        /// <summary>
        /// Get query suggestions based on parameters
        /// </summary>
        /// <param name="searchText">text of search box</param>
        /// <param name="maxCount">maximum number of search query suggestions a response will include</param>
        /// <returns>QuerySuggestionResponse</returns>
        [OperationContract(Action = "GetQuerySuggestionsFromQueryMaxCount")]
        QuerySuggestionResponse GetQuerySuggestions(string searchText, int maxCount);

        /// <summary>
        /// Get query suggestions based on parameters
        /// </summary>
        /// <param name="request">the request should include searchText, maxCount and locale</param>
        /// <returns>QuerySuggestionResponse</returns>
        [OperationContract(Action = "GetQuerySuggestionsFromRequest", Name = "GetQuerySuggestionsFromRequest")]
        QuerySuggestionResponse GetQuerySuggestions(QuerySuggestionRequest request);

        /// <summary>
        /// Get query completion based on request
        /// </summary>
        /// <param name="request">the request should include searchText, maxCount and locale</param>
        /// <returns>QueryCompletionResponse</returns>
        [OperationContract(Action = "GetQueryCompletionsFromRequest")]
        QueryCompletionResponse GetQueryCompletions(QueryCompletionRequest request);

        /// <summary>
        /// Get query completion based on parameters
        /// </summary>
        /// <param name="searchText">text of search box</param>
        /// <param name="maxCount">maximum number of search query completions a response will include</param>
        /// <returns>QueryCompletionResponse</returns>
        [OperationContract(Action = "GetQueryCompletionsFromQueryMaxCount", Name = "GetQueryCompletionsFromQueryMaxCount")]
        QueryCompletionResponse GetQueryCompletions(string searchText, int maxCount);

        /// <summary>
        /// Get query completion based on parameters
        /// </summary>
        /// <param name="searchText">text of search box</param>
        /// <param name="maxCount">maximum number of search query completions a response will include</param>
        /// <param name="sortOrder">sorting order of the query completion</param>
        /// <returns>QueryCompletionResponse</returns>
        [OperationContract(Action = "GetQueryCompletionsFromQueryMaxCountSortOrder", Name = "GetQueryCompletionsFromQueryMaxCountSortOrder")]
        QueryCompletionResponse GetQueryCompletions(string searchText, int maxCount, QueryCompletionSortOrder sortOrder);
    }
}
