using Jallavik.Cms.Search;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.BusinessObjects.Caching
{
    /// <summary>
    /// Caching wrapper over IIntegratedSearchMapping. Single mappings are keyed by a number derived
    /// from their Guid, and the full list is keyed by 0.
    /// </summary>
    public class IntegratedSearchMappingCache : CacheService<IIntegratedSearchMapping>, IIntegratedSearchMapping
    {
        #region Constructors

        /// <summary>
        /// Creates a new instance without setting a cache expiration. 
        /// </summary>
        public IntegratedSearchMappingCache() { }

        /// <summary>
        /// Initializes a new instance of the IntegratedSearchMappingCache
        /// </summary>
        /// <param name="cacheSeconds">How many seconds until the cached data expires</param>
        public IntegratedSearchMappingCache(int cacheSeconds) : base(cacheSeconds) { }

        /// <summary>
        /// Initializes a new instance of the IntegratedSearchMappingCache
        /// </summary>
        /// <param name="cacheSeconds">How many seconds until the cached data expires</param>
        /// <param name="expirationType">Type of cache expiration</param>
        public IntegratedSearchMappingCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType) { }

        #endregion

        #region Properties

        protected override string KeyPrefix
        {
            get { return "integratedSearchMapping:"; }
        }

        #endregion

        #region Implementation

        public void Add(IntegratedSearchMappingData mapping)
        {
            this.Service.Add(mapping);
            // The single-mapping key and the list key 0 are both cleared here.
            this.CacheManager.Invalidate(GetCacheKey(GetCacheId(mapping.Id)));
            this.CacheManager.Invalidate(GetCacheKey(0));
        }

        public void Update(IntegratedSearchMappingData mapping)
        {
            this.Service.Update(mapping);
            this.CacheManager.Invalidate(GetCacheKey(GetCacheId(mapping.Id)));
            // Key 0 holds the full list from Get(), so any change to a mapping clears it too.
            this.CacheManager.Invalidate(GetCacheKey(0));
        }

        public void Delete(Guid id)
        {
            this.Service.Delete(id);
            // The service call runs first; if it throws, no entry is cleared.
            this.CacheManager.Invalidate(GetCacheKey(GetCacheId(id)));
            this.CacheManager.Invalidate(GetCacheKey(0));
        }

        public IntegratedSearchMappingData Get(Guid id)
        {
            string cacheKey = GetCacheKey(GetCacheId(id));
            IntegratedSearchMappingData data = this[cacheKey] as IntegratedSearchMappingData;
            if (data == null)
            {
                data = this.Service.Get(id);
                this.CacheItem(cacheKey, data);
            }

            return data;
        }

        public List<IntegratedSearchMappingData> Get()
        {
            string cacheKey = GetCacheKey(0);
            // A list stored by another path under this key only counts if it is a List of this
            // exact type; anything else reads as a miss.
            List<IntegratedSearchMappingData> list = this[cacheKey] as List<IntegratedSearchMappingData>;
            if (list == null)
            {
                list = this.Service.Get();
                this.CacheItem(cacheKey, list);
            }

            return list;
        }

        #endregion

        /// <summary>
        /// This lets a Guid use the base long key helper. The result always lies in int range, and
        /// Convert.ToInt64 only widens it.
        /// </summary>
        private long GetCacheId(Guid id)
        {
            return Convert.ToInt64(id.GetHashCode());
        }
    }
}
