/*
 * Caches redirect lookups by request URL in front of a redirect service. GetTarget keys each
 * lookup by the URL's path relative to the site path plus its query, caches an empty RedirectData
 * when no redirect exists, and returns null for any entry without a target URL. Writes go to the
 * service and then invalidate the per-URL key and broader segments, while GetItem and GetList
 * always read from the service.
 */
namespace Jallavik.Cms.BusinessObjects.Caching.Settings.UrlAliasing
{
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Settings.UrlAliasing;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using System;
    using System.Collections.Generic;

    public class RedirectManagerCache
        :CacheService<IRedirectManager>, IRedirectManager
    {
        public RedirectManagerCache()
        {
        }

        public RedirectManagerCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        public RedirectManagerCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds,expirationType)
        {
        }
        protected override string KeyPrefix
        {
            get
            {
                return "urlRedirectMappingData:";
            }
        }

        public RedirectData GetTarget(Uri url)
        {
            // KeyPrefix already ends in a colon, so keys look like
            // "urlRedirectMappingData::URL:about/us?x=1".
            string key = this.KeyPrefix + ":URL:" + GetAliasPart(url, true);
            RedirectData data = this[key] as RedirectData;
            if (null == data)
            {
                data = base.Service.GetTarget(url);
                if(null==data)
                {
                    // Caching an empty object remembers that the URL has no redirect, so repeat
                    // lookups skip the service; the entry carries the UrlRedirects segment that
                    // Update and DeleteAll clear.
                    data = new RedirectData();
                }

                base.CacheItem(key, data, new string[]{"Segment:Jallavik", "Segment:Jallavik:UrlRedirects"});         
            }

            if (string.IsNullOrEmpty(data.TargetURL))
            {
                return null;
            }

            return data;
        }

        public RedirectData Add(RedirectData data)
        {
            RedirectData obj = base.Service.Add(data);
            base.CacheManager.Invalidate(this.KeyPrefix + ":URL:" + data.SourceURL);
            // This also drops the cached "no alias" answers that UrlRequestManagerCache tags with
            // the NonAlias segment.
            this.InvalidateCacheSegment("Segment:Jallavik:UrlAliasing:NonAlias");
            return obj;
        }

        public RedirectData Update(RedirectData data)
        {
            RedirectData obj = base.Service.Update(data);
            base.CacheManager.Invalidate(this.KeyPrefix + ":URL:" + data.SourceURL);
            // The source URL may have changed, so lookups cached under the old URL are cleared too.
            base.CacheManager.InvalidateCacheSegment("Segment:Jallavik:UrlRedirects");
            this.InvalidateCacheSegment("Segment:Jallavik:UrlAliasing:NonAlias");    

            return obj;
        }

        public void Delete(long RedirectId)
        {
            // this method takes a different approach of clearing caches 
            // since we need to get the item being deleted from the db.
            // since we get the item for its sourceURL to remove it from cache.

            RedirectData data = this.GetItem(RedirectId);

            base.Service.Delete(RedirectId);
            base.CacheManager.Invalidate(this.KeyPrefix + ":URL:" + data.SourceURL);
           }

        public void DeleteAll()
        {
            base.Service.DeleteAll();
            base.CacheManager.InvalidateCacheSegment("Segment:Jallavik:UrlRedirects");
        }

        /// <summary>
        /// Reads are not cached here, so Delete gets the item's current SourceURL from the service.
        /// </summary>
        public RedirectData GetItem(long RedirectId)
        {
            return base.Service.GetItem(RedirectId);            
        }

        public List<RedirectData> GetList(RedirectCriteria criteria)
        {
            return base.Service.GetList(criteria);
        }

        /// <summary>
        /// Lowercases the URL's path and then removes the site path. With site path "/" only the
        /// leading slashes go, so "/About/Us" becomes "about/us"; otherwise every occurrence of the
        /// lowercased site path is removed, so site path "/cms/" turns "/cms/about" into "about".
        /// When includeQuery is set, the query with its leading "?" is appended with its case
        /// unchanged.
        /// </summary>
        public string GetAliasPart(Uri url, bool includeQuery)
        {
            string searchString = RequestInformation.SitePath;
            string result = string.Empty;
            char[] charArr = new char[] { '/' };

            if (searchString == null)
            {
                searchString = string.Empty;
            }

            result = url.LocalPath.ToLower();
            if (searchString == "/")
            {
                result = result.TrimStart(charArr);
            }
            else
            {
                result = result.Replace(searchString.ToLower(), string.Empty);
            }
            if (includeQuery)
            {
                result += url.Query;
            }
            return result;
        }
    }
}
