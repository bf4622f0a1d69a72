/*
 * Caches single connection lookups by id and paged list queries in front of the wrapped
 * IDxHConnection, and calls the service only on a miss. Keys are built from the
 * "dxhConnectionData:" prefix. Lists go through the base prefix-based CacheList, and each query's
 * paging total is kept in its own entry. Update and Delete invalidate only after the service call
 * returns, so a service call that throws leaves the cache as it was.
 */
namespace Jallavik.Cms.BusinessObjects.Caching.Settings.DxH
{
    using System.Collections.Generic;
    using Jallavik.Cms.Settings.DxH;

    /// <summary>
    /// Caching wrapper over IDxHConnection. Add, Update and Delete pass straight to Service;
    /// Update and Delete also drop the cached connection.
    /// </summary>
    public class DxHConnectionCache : CacheService<IDxHConnection>, IDxHConnection
    {
        public DxHConnectionCache() : base() { }

        public DxHConnectionCache(int cacheSeconds): base(cacheSeconds) { }

        public DxHConnectionCache(int cacheSeconds, int expirationType): base(cacheSeconds, expirationType) { }

        protected override string KeyPrefix
        {
            get { return "dxhConnectionData:"; }
        }

        #region IDxHConnection Member
        public DxHConnectionData Add(DxHConnectionData dxhConnectionData)
        {
            // Add neither stores nor drops anything. A new connection first reaches the cache on a
            // later GetItem or list miss.
            return this.Service.Add(dxhConnectionData);
        }

        public DxHConnectionData Update(DxHConnectionData dxhConnectionData)
        {
            DxHConnectionData updated = this.Service.Update(dxhConnectionData);
            // Drops the entry GetItem reads and the one a cached list holds.
            this.InvalidateCacheSegment(this.GetCacheKey(dxhConnectionData.Id));
            this.InvalidateCacheSegment(this.KeyPrefix + dxhConnectionData.Id);
            return updated;
        }

        public void Delete(long id)
        {
            this.Service.Delete(id);
            // Drops the entry GetItem reads and the one a cached list holds.
            this.InvalidateCacheSegment(this.GetCacheKey(id));
            this.InvalidateCacheSegment(this.KeyPrefix + id);
        }

        public DxHConnectionData GetItem(long id)
        {
            string cacheKey = this.GetCacheKey(id);

            DxHConnectionData dxhConnectionData = this[cacheKey] as DxHConnectionData;

            if (dxhConnectionData == null)
            {
                dxhConnectionData = this.Service.GetItem(id);
                // No segment keys are passed, so the entry gets whatever tagging the base
                // CacheItem applies by default.
                this.CacheItem(cacheKey, dxhConnectionData);
            }

            return dxhConnectionData;
        }

        public List<DxHConnectionData> GetList(DxHConnectionCriteria criteria)
        {
            string listKey = this.GetCacheKey(criteria);
            var list = this.GetCachedList<DxHConnectionData>(listKey);
            string pkey = this.GetPagingInfoTotalRecordsCacheKey(criteria);

            if (list == null)
            {
                list = this.Service.GetList(criteria);
                this.CacheList<DxHConnectionData>(list, listKey, this.KeyPrefix, null);

                // The service sets criteria.PagingInfo.TotalRecords. Only a positive total is
                // stored for later cache hits to read back.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    this.CacheItem(pkey, criteria.PagingInfo);
                }
            }
            else
            {
                var pagingInfo = this.GetCachedPagingInfo(pkey);
                // This only raises the caller's total: a cached 40 over the caller's 0 sets 40,
                // and a larger caller value is kept.
                if (pagingInfo != null && pagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = pagingInfo.TotalRecords;
                }
            }

            return list;
        }

        /// <summary>
        /// The ref parameter is passed on as a plain value. GetList can change the criteria's
        /// PagingInfo, but it never replaces the caller's criteria reference.
        /// </summary>
        List<DxHConnectionData> IDxHConnection.GetListRef(ref DxHConnectionCriteria criteria)
        {
            return this.GetList(criteria);
        }
        #endregion
    }
}
