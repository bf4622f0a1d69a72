/*
 * Reads search settings from an ISearchSettings service created lazily from ObjectFactory with the
 * current RequestInformation.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Search;

namespace Jallavik.Cms.Framework.Search
{
    public class SearchSettingsManager : CmsApi<SearchSettingsManager>
    {
        private ISearchSettings _searchSettings;

        public SearchSettingsManager() : base() { }
        public SearchSettingsManager(ApiAccessMode mode) : base(mode) { }

        protected ISearchSettings SearchSettingsService
        {
            get
            {
                return _searchSettings ?? (_searchSettings = ObjectFactory.GetSearchSettings(RequestInformation));
            }
        }

        /// <summary>
        /// Calls the service's GetItem without a try/catch, so failures are not logged here.
        /// </summary>
        public SearchSettingsData Get()
        {
            return SearchSettingsService.GetItem();
        }
    }
}
