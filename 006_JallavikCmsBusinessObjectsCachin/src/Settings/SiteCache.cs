namespace Jallavik.Cms.BusinessObjects.Caching.Settings
{        
    using Jallavik.Cms.Settings;
    using System.Collections;
    using System.Collections.Generic;

    public class SiteCache: CacheService<ISite>,ISite
    {
        #region constructors
        public SiteCache()
            : base()
        {
        }

        public SiteCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        public SiteCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        {
        }     
        #endregion
     
        protected override string KeyPrefix
        {
            get
            {
                return "ISite:";
            }
        }

        #region Properties

        /// <summary>
        /// Get and set pass straight through to the wrapped service; nothing is stored here.
        /// </summary>
        public override Jallavik.Cms.Common.EkRequestInformation RequestInformation
        {
            get
            {
                return base.Service.RequestInformation;
            }
            set
            {
                base.Service.RequestInformation = value;
            }
        }
	    #endregion
             
        public IDictionary GetSiteVariableDictionary()
        {
            // The dictionary is kept under the bare prefix "ISite:".
            string cacheKey = KeyPrefix;
            IDictionary siteVars = base[cacheKey] as IDictionary;
            if (null == siteVars)
            {
                siteVars = base.Service.GetSiteVariableDictionary();
                base.CacheItem(cacheKey, siteVars);
            }

            return siteVars;
        }

        public void UpdateSiteCurrency(int defaultCurrency)
        {
            base.Service.UpdateSiteCurrency(defaultCurrency);
        }

        public bool IsMultiSite()
        {
           return base.Service.IsMultiSite();
        }

        public long GetSiteId(string host)
        {
            // The host is reduced to its hash code, so hosts with equal hash codes share one
            // entry.
            string sortedKey = GetCacheKey(0) + ":SiteID:" + host.GetHashCode();
            long sortedVal = -1;
            if (base[sortedKey] != null)
            {
                // The cached value must be a boxed long, or the unbox throws.
                sortedVal = (long)base[sortedKey];
            }

            // -1 marks a miss. A service result of -1 is cached but fetched again on every call.
            if (sortedVal == -1)
            {
                sortedVal = base.Service.GetSiteId(host);
                base.CacheItem(sortedKey, sortedVal);
            }

            return sortedVal;
        }

        public Dictionary<long, string> GetSiteList()
        {
            string sortedKey = GetCacheKey(0) + ":GetSiteList";
            // This is a direct cast, so another type stored under this key throws
            // InvalidCastException instead of being treated as a miss.
            Dictionary<long, string> sortedVal = (Dictionary<long, string>)base[sortedKey];
            if (sortedVal == null)
            {
                sortedVal = base.Service.GetSiteList();
                base.CacheItem(sortedKey, sortedVal);
            }

            return sortedVal;
        }
    }
}
