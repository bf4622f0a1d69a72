/*
 * Fetches query suggestions and completions from an IQueryPropositionManager service, either from
 * a search string plus maximum count or from a request object. Unlike the organization managers,
 * it gets the service from ObjectFactory without a RequestInformation argument and caches it after
 * first use. All methods except the sort-order overload log exceptions with
 * EkException.LogException and rethrow them.
 */
using static Jallavik.Cms.Common.EkEnumeration;
using Jallavik.Cms.Search;

namespace Jallavik.Cms.Framework.Search
{
    public class QueryPropositionManager : CmsApi<QueryPropositionManager>
    {
        private IQueryPropositionManager _queryPropositionManager;
        public QueryPropositionManager() : base() { }
        public QueryPropositionManager(ApiAccessMode mode) : base(mode) { }
        
        protected IQueryPropositionManager QueryPropositionService
        {
            get
            {
                // No request context is passed to the factory here; the result is stored so later
                // calls reuse it.
                return _queryPropositionManager ?? (_queryPropositionManager = ObjectFactory.GetQueryPropositionManager());
            }
        }

        public QuerySuggestionResponse GetQuerySuggestions(string searchText, int maxCount)
        {
            try
            {
                return QueryPropositionService.GetQuerySuggestions(searchText, maxCount);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public QuerySuggestionResponse GetQuerySuggestions(QuerySuggestionRequest request)
        {
            try
            {
                return QueryPropositionService.GetQuerySuggestions(request);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public QueryCompletionResponse GetQueryCompletions(QueryCompletionRequest request)
        {
            try
            {
                return QueryPropositionService.GetQueryCompletions(request);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public QueryCompletionResponse GetQueryCompletions(string searchText, int maxCount)
        {
            try
            {
                return QueryPropositionService.GetQueryCompletions(searchText, maxCount);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// This is the only overload that takes a sort order, and the only one without a try/catch,
        /// so its exceptions propagate without being logged here.
        /// </summary>
        public QueryCompletionResponse GetQueryCompletions(string searchText, int maxCount, QueryCompletionSortOrder sortOrder)
        {
            return QueryPropositionService.GetQueryCompletions(searchText, maxCount, sortOrder);
        }
    }
}
