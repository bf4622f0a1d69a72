namespace Jallavik.Cms.BusinessObjects.Caching.Settings.UrlAliasing
{
    using System.Collections.Generic;
    using Jallavik.Cms;
    using Jallavik.Cms.Settings.UrlAliasing;
    using Jallavik.Cms.UrlAliasing;

    /// <summary>
    /// Caching wrapper over IRegExAliasManager, with item, list and alias-target lookups served
    /// from the cache.
    /// </summary>
    public class RegExAliasCache : CacheService<IRegExAliasManager>, IRegExAliasManager
    {
        public RegExAliasCache() : base() { }

        public RegExAliasCache(int cacheSeconds): base(cacheSeconds) { }

        public RegExAliasCache(int cacheSeconds, int expirationType): base(cacheSeconds, expirationType) { }

        /// <summary>
        /// This prefix has no trailing colon, so GetTarget supplies its own.
        /// </summary>
        protected override string KeyPrefix
        {
            get { return "urlAliasingRegexData"; }
        }

        #region IRegExAliasManager Members

        public UrlAliasRegExData Add(UrlAliasRegExData data)
        {
            return this.Service.Add(data);
        }

        public UrlAliasRegExData Update(UrlAliasRegExData data)
        {
            // ClearCache runs before the update passes through to Service.
            this.ClearCache();
            return this.Service.Update(data);
        }

        public void Delete(long regExId)
        {
            this.Service.Delete(regExId);
            // ClearCache only reaches the service, so this wrapper drops its own entries: the
            // item GetItem reads, the item a cached list holds, and the alias targets.
            this.InvalidateCacheSegment(this.GetCacheKey(regExId));
            this.InvalidateCacheSegment(this.KeyPrefix + regExId);
            this.InvalidateCacheSegment("Segment:Jallavik:UrlAliasing");
        }

#if REGEX_ALIAS_BY_SITE_AND_EXPRESSION
        public void Delete(long siteId, string expression)
        {
            this.ClearCache();
            this.Service.Delete(siteId, expression);
        }

#endif

        public UrlAliasRegExData GetItem(long regExId)
        {
            string cacheKey = this.GetCacheKey(regExId);

            UrlAliasRegExData data = this[cacheKey] as UrlAliasRegExData;

            if (data == null)
            {
                data = this.Service.GetItem(regExId);
                // A null result is not cached, so a missing id reaches the service on every call.
                if (data != null)
                {
                    this.CacheItem(cacheKey, data);
                }
            }

            return data;
        }

#if REGEX_ALIAS_BY_SITE_AND_EXPRESSION
        public UrlAliasRegExData GetItem(long siteId, string expression)
        {
            // Lookups by site and expression get their own key, separate from lookups by id.
            string cacheKey = this.GetCacheKey(siteId, 0, expression);

            UrlAliasRegExData data = this[cacheKey] as UrlAliasRegExData;

            if (data == null)
            {
                data = this.Service.GetItem(siteId, expression);
                if (data != null)
                {
                    this.CacheItem(cacheKey, data);
                }
            }

            return data;
        }

#endif

        public List<UrlAliasRegExData> GetList(RegExAliasCriteria criteria)
        {
            string listKey = this.GetCacheKey(criteria);
            var list = this.GetCachedList<UrlAliasRegExData>(listKey);
            string pkey = this.GetPagingInfoTotalRecordsCacheKey(criteria);

            if (list == null)
            {
                list = this.Service.GetList(criteria);
                this.CacheList<UrlAliasRegExData>(list, listKey, this.KeyPrefix, null);

                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    this.CacheItem(pkey, criteria.PagingInfo);
                }
            }
            else
            {
                var pagingInfo = this.GetCachedPagingInfo(pkey);
                if (pagingInfo != null && pagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = pagingInfo.TotalRecords;
                }
            }

            return list;
        }

        List<UrlAliasRegExData> IRegExAliasManager.GetListRef(ref RegExAliasCriteria criteria)
        {
            return this.GetList(criteria);
        }

        public string GetTarget(string urlAlias, string host)
        {
            // urlAlias must not be null, because calling ToString on it throws. Alias "a/b" with
            // host "h" gives "urlAliasingRegexData:URLAlias:a/b:host:h".
            string cacheKey = this.KeyPrefix + ":URLAlias:" + urlAlias.ToString() + ":host:" + host;
            string target = this[cacheKey] as string;
            if (target == null)
            {
                target = this.Service.GetTarget(urlAlias, host);
                // A null target is not cached and is asked for again on the next call.
                if (target != null)
                {
                    // Tagged with the UrlAliasing segment, so invalidating
                    // "Segment:Jallavik:UrlAliasing", as UrlAliasDataCache.DeleteAll does, also
                    // drops these targets.
                    this.CacheItem(cacheKey, target, new string[] { "Segment:Jallavik", "Segment:Jallavik:UrlAliasing" });
                }
            }

            return target;
        }

        /// <summary>
        /// Forwards to the service. This wrapper removes none of its own entries here.
        /// </summary>
        public void ClearCache()
        {
            this.Service.ClearCache();
        }
        #endregion
    }
}
