/*
 * Passes each query suggestion and completion call through to an IQueryProposition service and
 * returns that service's response unchanged. The service and the request information are each
 * resolved from ObjectFactory on first read and then kept for the life of the instance.
 * RequestInformation is never handed to the service by anything here.
 */
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Query suggestions and completions (IQueryPropositionManager, the framework's
    /// QueryPropositionManager's): each call hands on to the suggestion and completion service the
    /// site registers as IQueryProposition (Solr's or SharePoint's).
    /// </summary>
    public class CmsQueryPropositionManager : IQueryPropositionManager
    {
        /// <summary>
        /// Null until first read or set; the getter fills it from the request info provider, and
        /// setting it back to null makes the next read fetch it again.
        /// </summary>
        private EkRequestInformation _requestInformation;
        private IQueryProposition _service;

        public EkRequestInformation RequestInformation
        {
            get { return _requestInformation ?? (_requestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation()); }
            set { _requestInformation = value; }
        }

        /// <summary>
        /// Resolved on the first call and cached in _service, so every later call on this manager
        /// reaches the same service object.
        /// </summary>
        private IQueryProposition Service
        {
            get { return _service ?? (_service = ObjectFactory.Get<IQueryProposition>()); }
        }

        public QuerySuggestionResponse GetQuerySuggestions(string searchText, int maxCount) { return Service.GetQuerySuggestions(searchText, maxCount); }
        public QuerySuggestionResponse GetQuerySuggestions(QuerySuggestionRequest request) { return Service.GetQuerySuggestions(request); }
        public QueryCompletionResponse GetQueryCompletions(QueryCompletionRequest request) { return Service.GetQueryCompletions(request); }
        public QueryCompletionResponse GetQueryCompletions(string searchText, int maxCount) { return Service.GetQueryCompletions(searchText, maxCount); }
        public QueryCompletionResponse GetQueryCompletions(string searchText, int maxCount, QueryCompletionSortOrder sortOrder) { return Service.GetQueryCompletions(searchText, maxCount, sortOrder); }
    }
}
