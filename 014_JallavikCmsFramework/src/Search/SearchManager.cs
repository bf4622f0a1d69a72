/*
 * Runs searches through an ISearchManager service that is taken from ObjectFactory without request
 * information and cached on first use. Advanced and keyword criteria go to separate Search
 * overloads, and exceptions are logged and then rethrown.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Search;

namespace Jallavik.Cms.Framework.Search
{
    public class SearchManager : CmsApi<SearchManager>
    {
        private ISearchManager _searchService;
        public SearchManager() : base() { }
        public SearchManager(ApiAccessMode mode) : base(mode) { }

        protected ISearchManager SearchService
        {
            get
            {
                return _searchService ?? (_searchService = ObjectFactory.GetSearchManager());
            }
        }

        public SearchResponseData Search(AdvancedSearchCriteria criteria)
        {
            try
            {
                return SearchService.Search(criteria);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// This overload is chosen over the advanced one when the argument's declared type is
        /// KeywordSearchCriteria.
        /// </summary>
        public SearchResponseData Search(KeywordSearchCriteria criteria)
        {
            try
            {
                return SearchService.Search(criteria);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
