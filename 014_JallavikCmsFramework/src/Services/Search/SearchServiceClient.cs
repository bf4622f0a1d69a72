/*
 * Runs advanced and keyword searches by forwarding the criteria to ServiceInstance, built from the
 * SearchService.svc name, and returning its response unchanged.
 */
namespace Jallavik.Cms.Framework.Services.Search
{
    using Jallavik.Cms.Search;

    using Microsoft.Practices.Unity;

    public class SearchServiceClient : ServiceClient<ISearchManager>, ISearchManager
    {
        [InjectionConstructor]
        public SearchServiceClient()
            : base("SearchService.svc")
        {
        }

        public SearchServiceClient(string authenticationToken)
            : base("SearchService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// The overload is chosen at compile time from the criteria's static type, and each one
        /// forwards to the matching service overload.
        /// </summary>
        public SearchResponseData Search(AdvancedSearchCriteria criteria)
        {
            return ServiceInstance.Search(criteria);
        }

        public SearchResponseData Search(KeywordSearchCriteria criteria)
        {
            return ServiceInstance.Search(criteria);
        }
    }

}
