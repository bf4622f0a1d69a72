/*
 * Applies and registers search property rules through an ISearchPropertyRule service, fetched from
 * ObjectFactory without request information on first use and then cached. Process runs the service
 * against either a search result or a criteria object, and Add registers a result rule or a
 * criteria rule, chosen by overload. Exceptions are logged via EkException.LogException and
 * rethrown.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Search;

namespace Jallavik.Cms.Framework.Search
{
    public class SearchPropertyRuleManager : CmsApi<SearchPropertyRuleManager>
    {
        private ISearchPropertyRule _searchPropertyRuleService;
        public SearchPropertyRuleManager() : base() { }

        protected ISearchPropertyRule SearchPropertyRuleService
        {
            get
            {
                return _searchPropertyRuleService ?? (_searchPropertyRuleService = ObjectFactory.GetSearchPropertyRule());
            }
        }

        public SearchPropertyRuleManager(ApiAccessMode mode) : base(mode) { }
       
        public void Process(Jallavik.Cms.Search.SearchResultData result)
        {
            try
            {
                SearchPropertyRuleService.Process(result);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        
        public void Process(SearchCriteria criteria)
        {
            try
            {
                SearchPropertyRuleService.Process(criteria);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// The Add overload that runs depends on whether the rule's declared type is
        /// ISearchResultRule or ISearchCriteriaRule. An argument typed as both would make the call
        /// ambiguous and need a cast.
        /// </summary>
        public void Add(ISearchResultRule rule)
        {
            try
            {
                SearchPropertyRuleService.Add(rule);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        public void Add(ISearchCriteriaRule rule)
        {
            try
            {
                SearchPropertyRuleService.Add(rule);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
