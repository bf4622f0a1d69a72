using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.Site;
using System.Web;

namespace Jallavik.Cms.Search.Rules
{
    /// <summary>
    /// The Multi Site Rule Manager
    /// </summary>
    class MultiSiteRuleManager
    {
        private const string CacheKeyPrefix = "jallavik:search:multisiterule";

        /// <summary>
        /// Constructor
        /// </summary>
        private MultiSiteRuleManager()
        {
        }

        /// <summary>
        /// Create an instance of the <see cref="MultiSiteRuleManager"/> object
        /// </summary>
        /// <returns></returns>
        public static MultiSiteRuleManager Create()
        {
            return new MultiSiteRuleManager();
        }

        /// <summary>
        /// Gets the cache key
        /// </summary>
        /// <param name="siteId">The site identifier</param>
        /// <returns>The cache key</returns>
        private string GetCacheKey(long siteId)
        {
            // Example: site 42 gives the key "jallavik:search:multisiterule:42", so each site has
            // its own cache entry.
            return string.Join(":", CacheKeyPrefix, siteId.ToString());
        }

        /// <summary>
        /// Gets an <see cref="MultiSiteRuleData"/> item
        /// </summary>
        /// <returns></returns>
        public MultiSiteRuleData GetItem(long siteId)
        {
            string cacheKey = GetCacheKey(siteId);
            MultiSiteRuleData result = null;
            // The cache is used only inside a live HTTP context; outside one every call goes to
            // the folder store.
            if (Common.EkFunctions.IsContextValid())
            {
                result = HttpContext.Current.Cache[cacheKey] as MultiSiteRuleData;
            }
            // A miss or an expired entry rebuilds the data from the site folder's staging and
            // production domains.
            if (result == null)
            {
                var siteData = ObjectFactory.GetFolder().GetItem(siteId, false);
                result = new MultiSiteRuleData
                {
                    StagingDomain = siteData.DomainStaging,
                    ProductionDomain = siteData.DomainProduction
                };
                if (Common.EkFunctions.IsContextValid())
                {
                    // Entries are stored with no expiry or dependency, so domain changes show only
                    // after the cache entry is removed.
                    HttpContext.Current.Cache[cacheKey] = result;
                }
            }
            return result;
        }
    }
}
