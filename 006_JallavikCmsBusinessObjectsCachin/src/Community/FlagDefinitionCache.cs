using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Flag;
using System.Collections.Generic;

namespace Jallavik.Cms.BusinessObjects.Caching.Community
{
    /// <summary>
    /// Caching wrapper over IFlagDefinitionManager. Reads go through the cache; Add, Update and
    /// Delete pass straight to the service and touch no cache entry here.
    /// </summary>
    internal class FlagDefinitionCache : CacheService<IFlagDefinitionManager>, IFlagDefinitionManager
    {
        #region Constructors

        /// <summary>
        /// Creates a new instance without setting a cache expiration.
        /// </summary>
        public FlagDefinitionCache() { }

        /// <summary>
        /// Initializes a new instance of the FlagDefinitionCache
        /// </summary>
        /// <param name="cacheSeconds">How many seconds until the cached data expires</param>
        public FlagDefinitionCache(int cacheSeconds) : base(cacheSeconds) { }

        /// <summary>
        /// Initializes a new instance of the FlagDefinitionCache
        /// </summary>
        /// <param name="cacheSeconds">How many seconds until the cached data expires</param>
        /// <param name="expirationType">Type of cache expiration</param>
        public FlagDefinitionCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType) { }

        #endregion

        #region Properties

        /// <summary>
        /// Prefix for keys built by the base helpers, and the prefix that GetList registers its
        /// list entries under.
        /// </summary>
        protected override string KeyPrefix
        {
            get { return "flagDefinition:"; }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Adds a new object into cmsflagdefinition table
        /// </summary>
        /// <param name="FlagDefinitionData">FlagDefinitionData object</param>
        /// <returns>FlagDefinitionData</returns>
        public FlagDefData Add(FlagDefData FlagDefinitionData)
        {
            return this.Service.Add(FlagDefinitionData);
        }

        /// <summary>
        /// Updates an existing object in cmsflagdefinition table
        /// </summary>
        /// <param name="FlagDefinitionData">FlagDefinitionData object</param>
        /// <returns>FlagDefinitionData</returns>
        public FlagDefData Update(FlagDefData FlagDefinitionData)
        {
            return this.Service.Update(FlagDefinitionData);
        }

        /// <summary>
        /// Deletes an object from flagdefinition table.
        /// </summary>
        /// <param name="id">Id of the object being deleted.</param>
        public void Delete(long id)
        {
            this.Service.Delete(id);
        }

        /// <summary>
        /// Get an object from cmsflagdefinition table
        /// </summary>
        /// <param name="id">Id of cmsflagdefinition object</param>
        /// <returns>FlagDefinitionData</returns>
        public FlagDefData GetItem(long id)
        {
            string cacheKey = GetCacheKey(id);

            // A missing entry, or one that is not a FlagDefData, reads as null and falls through
            // to the service.
            FlagDefData flagData = this[cacheKey] as FlagDefData;

            if (flagData == null)
            {
                // A null result is handed to CacheItem as is. A stored null still reads as a miss
                // above, so an id with no record reaches the service on every call.
                flagData = this.Service.GetItem(id);
                CacheItem(cacheKey, flagData);
            }

            return flagData;
        }

        /// <summary>
        /// Returns a list of flag definitions
        /// </summary>
        /// <param name="criteria">Criteria containing Filtering and paging information</param>
        /// <returns>a list of FlagDefData</returns>
        public List<FlagDefData> GetList(FlagDefinitionCriteria criteria)
        {
            string cacheKey = GetCacheKey(criteria);

            List<FlagDefData> flagDatas = GetCachedList<FlagDefData>(cacheKey);

            // Built before the branch because both the miss path and the hit path use it.
            string pagingInfocacheKey = this.GetPagingInfoTotalRecordsCacheKey(criteria);

            if (flagDatas == null)
            {
                flagDatas = this.Service.GetList(criteria);
                CacheList(flagDatas, cacheKey, this.KeyPrefix, null);

                // TotalRecords is read back from the criteria after the service call. A zero total
                // is not stored, so a later hit leaves the caller's own value in place.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(pagingInfocacheKey, criteria.PagingInfo);
                }
            }
            else
            {
                // On a hit the service is not called, so the caller's total is restored from the
                // stored PagingInfo.
                PagingInfo cachedPagingInfo = this.GetCachedPagingInfo(pagingInfocacheKey);

                // The total is only ever raised, never lowered. For example, caller 0 and cached
                // 42 gives 42, while caller 50 and cached 42 stays 50.
                if (cachedPagingInfo != null && (cachedPagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords))
                {
                    criteria.PagingInfo.TotalRecords = cachedPagingInfo.TotalRecords;
                }
            }

            return flagDatas;
        }

        #endregion

        /// <summary>
        /// The ref is never reassigned, so the caller keeps the same criteria object. Only its
        /// PagingInfo total may change.
        /// </summary>
        List<FlagDefData> IFlagDefinitionManager.GetListRef(ref FlagDefinitionCriteria criteria)
        {
            return GetList(criteria);
        }
    }
}
