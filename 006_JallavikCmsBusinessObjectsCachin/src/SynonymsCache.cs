using System;
using System.Collections.Generic;
using Jallavik.Cms.Search;
using Factory = Jallavik.Cms.ObjectFactory;

namespace Jallavik.Cms.BusinessObjects.Caching
{
    /// <summary>
    /// Caching wrapper for ISynonyms. Reads go through the cache. Writes call Service first and
    /// then clear keys, so if the service throws, no key is cleared.
    /// </summary>
    public class SynonymsCache : CacheService<ISynonyms>, ISynonyms
    {
        /// <summary>
        /// Constructor for the CacheService
        /// </summary>
        public SynonymsCache() { }

        /// <summary>
        /// Constructor for the CacheService
        /// </summary>
        /// <param name="cacheSeconds">the cache life</param>
        public SynonymsCache(int cacheSeconds) : base(cacheSeconds) { }

        /// <summary>
        /// Constructor for the CacheService
        /// </summary>
        /// <param name="cacheSeconds">cacheSeconds the cache life</param>
        /// <param name="expirationType">expirationType the type of cache expiration</param>
        public SynonymsCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType) { }


        /// <summary>
        /// Prefix for the key in the CMSCache
        /// </summary>
        protected override string KeyPrefix
        {
            get { return "synonym:"; }
        }

        /// <summary>
        /// Returns a list of synonym sets of the specified language
        /// </summary>
        /// <param name="languageId"></param>
        /// <returns></returns>
        public List<SynonymSet> GetList(int languageId)
        {
            // The cast to long keys the language list the same way as the invalidations in Update,
            // Add and Delete.
            string key = GetCacheKey((long)languageId);
            List<SynonymSet> list = this[key] as List<SynonymSet>;
            // A missing entry, or one holding another type, reads as null and leads to a fresh
            // service call.
            if (list == null)
            {
                list = Service.GetList(languageId);
                this.CacheItem(key, list);
            }
            return list;
        }

        /// <summary>
        /// Returns a single synonym set
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public SynonymSet GetItem(Guid id)
        {
            // This key hashes the id's string form alone, with no language.
            string key = GetCacheKey(GetCacheId(id));
            SynonymSet data = this[key] as SynonymSet;

            if (data == null)
            {
                data = Service.GetItem(id);
                this.CacheItem(key, data);
            }

            return data;
        }

        /// <summary>
        /// Updates an existing synonym set
        /// </summary>
        /// <param name="data"></param>
        public void Update(SynonymSet data)
        {
            Service.Update(data);
            // Clears the item entry for this id (the key GetItem reads), then the language list that
            // may hold the set.
            this.CacheManager.Invalidate(GetCacheKey(GetCacheId(data.Id)));
            this.CacheManager.Invalidate(GetCacheKey((long)data.LanguageId));
        }

        /// <summary>
        /// Updates a range of synonym sets.
        /// </summary>
        /// <remarks>
        /// The caching strategy used key by key works here too, because the synonym set itself contains
        /// its language id.
        /// </remarks>
        /// <param name="data"></param>
        public void Update(List<SynonymSet> data)
        {
            Service.Update(data);

            // Sets that share a language clear the same list key once per set.
            foreach (SynonymSet set in data)
            {
                this.CacheManager.Invalidate(GetCacheKey(GetCacheId(set.Id)));
                this.CacheManager.Invalidate(GetCacheKey((long)set.LanguageId));
            }
        }

        /// <summary>
        /// Adds a new synonym set.
        /// </summary>
        /// <param name="data"></param>
        /// <returns>the added synonym set</returns>
        public SynonymSet Add(SynonymSet data)
        {
            SynonymSet set = Service.Add(data);
            // Only the language list key is cleared here.
            this.CacheManager.Invalidate(GetCacheKey((long)data.LanguageId));
            return set;
        }

        /// <summary>
        /// Adds a range of synonym sets.
        /// </summary>
        /// <remarks>For each new synonym set, only the
        /// cache of the language id the synonym set is added to is invalidated.</remarks>
        /// <param name="data"></param>
        /// <returns>the added synonym sets</returns>
        public List<SynonymSet> Add(List<SynonymSet> data)
        {
            List<SynonymSet> list = Service.Add(data);

            // Keys come from the LanguageId of the input sets, not from the returned list.
            foreach (SynonymSet set in data)
            {
                this.CacheManager.Invalidate(GetCacheKey((long)set.LanguageId));
            }

            return list;
        }

        /// <summary>
        /// Deletes a synonym set
        /// </summary>
        /// <param name="id">the id of the synonym set</param>
        /// <param name="languageId">the language id whose cache should be invalidated</param>
        public void Delete(Guid id, int languageId)
        {
            // If the service throws, the entries below stay cached.
            Service.Delete(id, languageId);
            this.CacheManager.Invalidate(GetCacheKey(GetCacheId(id)));
            this.CacheManager.Invalidate(GetCacheKey((long)languageId));
        }

        /// <summary>
        /// Synchronizes the synonym table with the search engine; the sets themselves are unchanged.
        /// </summary>
        public void Sync()
        {
            Service.Sync();
        }

        /// <summary>
        /// Returns string dependent id.
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        private long GetCacheId(Guid id)
        {
            // string.GetHashCode returns an int, so the id lies in the int range and can be
            // negative.
            return Convert.ToInt64(string.Format("{0}", id).GetHashCode());
        }

        /// <summary>
        /// Returns string dependent id.
        /// </summary>
        /// <param name="id"></param>
        /// <param name="languageId"></param>
        /// <returns></returns>
        private long GetCacheId(Guid id, int languageId)
        {
            // Hashes "{id}_{languageId}", so the same Guid gives a different id for each language.
            return Convert.ToInt64(string.Format("{0}_{1}", id, languageId).GetHashCode());
        }

    }
}
