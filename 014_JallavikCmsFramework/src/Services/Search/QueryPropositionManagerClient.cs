namespace Jallavik.Cms.Framework.Services.Search
{
    using Jallavik.Cms.Search;

    using Microsoft.Practices.Unity;

    /// <summary>
    /// Query suggestion and completion client. Unlike the settings clients, these methods do not
    /// call CloseService after the call.
    /// </summary>
    public class QueryPropositionManagerClient : ServiceClient<IQueryPropositionManager>, IQueryPropositionManager
    {
        [InjectionConstructor]
        public QueryPropositionManagerClient()
            : base("QueryPropositionService.svc")
        {
        }

        public QueryPropositionManagerClient(string authenticationToken)
            : base("QueryPropositionService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// This method returns a query suggestion response.
        /// </summary>
        /// <param name="searchText">The search query that has been entered by the searcher.  May have zero, one or more words.</param>
        /// <param name="maxCount">The maximum number of results to return with this call.</param>
        /// <returns>The query suggestions.</returns>
        public QuerySuggestionResponse GetQuerySuggestions(string searchText, int maxCount)
        {
            // searchText may hold zero or more words. maxCount sets the upper limit on how many
            // suggestions come back.
            return ServiceInstance.GetQuerySuggestions(searchText, maxCount);
        }

        /// <summary>
        /// This call uses the query suggestion service to return query suggestions
        /// based on the search text that is provided.
        /// </summary>
        /// <param name="request">The request.</param>
        /// <returns>The query suggestions.</returns>
        public QuerySuggestionResponse GetQuerySuggestions(QuerySuggestionRequest request)
        {
            return ServiceInstance.GetQuerySuggestions(request);
        }

        /// <summary>
        /// This call uses the query completion service to return query suggestions
        /// based on the search text that is provided.
        /// </summary>
        /// <param name="request">The request.</param>
        /// <returns>The query completions</returns>
        public QueryCompletionResponse GetQueryCompletions(QueryCompletionRequest request)
        {
            return ServiceInstance.GetQueryCompletions(request);
        }

        /// <summary>
        /// This method returns query completions using the query completion service.
        /// </summary>
        /// <param name="searchText">The search text.</param>
        /// <param name="maxCount">The max count.</param>
        /// <returns>The query completions</returns>
        public QueryCompletionResponse GetQueryCompletions(string searchText, int maxCount)
        {
            // Uses the service's default ordering; the overload below takes a sort order.
            return ServiceInstance.GetQueryCompletions(searchText, maxCount);
        }

        /// <summary>
        /// This method returns query completions using the query completion service.
        /// </summary>
        /// <param name="searchText">The search text.</param>
        /// <param name="maxCount">The max count.</param>
        /// <param name="sortOrder">The sort order.</param>
        /// <returns>The query completions</returns>
        public QueryCompletionResponse GetQueryCompletions(string searchText, int maxCount, QueryCompletionSortOrder sortOrder)
        {
            return ServiceInstance.GetQueryCompletions(searchText, maxCount, sortOrder);
        }
    }

}
