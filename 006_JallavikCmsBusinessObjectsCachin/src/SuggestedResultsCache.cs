/*
 * Caches published suggested result sets in front of a suggested results service. The whole
 * published list is kept under GetCacheKey(0), and single sets are kept under a key built from the
 * hash code of their Guid or phrase; requests for unpublished data skip the cache. Add, Update and
 * Delete call the service first and then clear the list entry and, where they have an id, that
 * id's entry.
 */
namespace Jallavik.Cms.BusinessObjects.Caching
{        
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Search;

    /// <summary>
    /// Cache service to cache a set an sub types of Suggested Resluts
    /// </summary>
    public class SuggestedResultsCache : CacheService<ISuggestedResults>, ISuggestedResults
    {
        public SuggestedResultsCache()
        {
        }

        public SuggestedResultsCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        public SuggestedResultsCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        {
        }

        protected override string KeyPrefix
        {
            get { return "suggestedResult:"; }
        }

        public List<SuggestedResultSet> GetList(bool loadPublishedOnly = true)
        {
            // Only the published entries, which the site reads, are cached.
            if (!loadPublishedOnly)
            {
                return base.Service.GetList(false);
            }

            string cacheKey = GetCacheKey(0);
            var cachedList = this[cacheKey] as List<SuggestedResultSet>;
            if (cachedList == null)
            {
                cachedList = base.Service.GetList();
                base.CacheItem(cacheKey, cachedList);
            }
            return cachedList;
        }

        public SuggestedResultSet GetItem(Guid id, bool loadPublishedOnly = true)
        {
            if (!loadPublishedOnly)
            {
                return base.Service.GetItem(id, false);
            }

            // For a Guid whose hash code is -7, the key is GetCacheKey(-7); phrase lookups build
            // their keys the same way.
            string cacheKey = GetCacheKey(GetCacheId(id));
            var suggestedResultSet = this[cacheKey] as SuggestedResultSet;
            if (suggestedResultSet == null)
            {
                suggestedResultSet = base.Service.GetItem(id);
                base.CacheItem(cacheKey, suggestedResultSet);
            }
            return suggestedResultSet;
        }

        public SuggestedResultSet GetItem(string phrase, bool loadPublishedOnly = true)
        {
            if (!loadPublishedOnly)
            {
                return base.Service.GetItem(phrase, false);
            }

            // Phrase entries are keyed by the phrase's hash and not by the set id, so they are
            // separate from the entries that GetItem(Guid) stores.
            string cacheKey = GetCacheKey(GetCacheId(phrase));
            var suggestedResultSet = this[cacheKey] as SuggestedResultSet;
            if (suggestedResultSet == null)
            {
                suggestedResultSet = base.Service.GetItem(phrase);
                base.CacheItem(cacheKey, suggestedResultSet);
            }
            return suggestedResultSet;
        }

        public void Delete(Guid id)
        {
            base.Service.Delete(id);
            base.CacheManager.Invalidate(GetCacheKey(GetCacheId(id)));
            // The list entry is cleared as well, because it may still hold the deleted set.
            base.CacheManager.Invalidate(GetCacheKey(0));
        }

        public SuggestedResultSet Add(SuggestedResultSet suggestedResultSet)
        {
            var setInfo = base.Service.Add(suggestedResultSet);
            // A new set changes only the published list, so only that entry is cleared.
            base.CacheManager.Invalidate(GetCacheKey(0));
            return setInfo;
        }

        public void Update(SuggestedResultSet suggestedResultSet)
        {   // will update set cache. Need to nuke setID cache.
            base.Service.Update(suggestedResultSet);
            base.CacheManager.Invalidate(GetCacheKey(GetCacheId(suggestedResultSet.Id)));
            base.CacheManager.Invalidate(GetCacheKey(0));
        }

        /// <summary>
        /// Convert.ToInt64 widens the 32-bit hash code, so each value from int.MinValue to
        /// int.MaxValue keeps the same number as a long.
        /// </summary>
        private long GetCacheId(Guid id)
        {
            return Convert.ToInt64(id.GetHashCode());
        }

        private long GetCacheId(string phrase)
        {
            return Convert.ToInt64(phrase.GetHashCode());
        }
    }
}
