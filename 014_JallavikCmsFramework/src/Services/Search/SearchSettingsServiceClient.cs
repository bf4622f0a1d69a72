/*
 * Fetches the search settings through ServiceInstance, built from the SearchSettingsService.svc
 * name; the class is internal, so only this assembly can create it.
 */
namespace Jallavik.Cms.Framework.Services.Search
{
    using Jallavik.Cms.Search;

    using Microsoft.Practices.Unity;

    internal class SearchSettingsServiceClient : ServiceClient<ISearchSettings>, ISearchSettings
    {
        [InjectionConstructor]
        public SearchSettingsServiceClient()
            : base("SearchSettingsService.svc")
        {
        }

        public SearchSettingsServiceClient(string authenticationToken)
            : base("SearchSettingsService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// Takes no id, and the service returns one settings item.
        /// </summary>
        public SearchSettingsData GetItem()
        {
            return ServiceInstance.GetItem();
        }
    }

}
