/*
 * Puts a read cache in front of IDxHUserConnection. GetItem and GetList check the cache first and
 * fill it from Service on a miss, while the void Add, Update and Delete only forward to Service.
 * GetList takes the generic Criteria<DxHUserConnectionProperty> and keeps its paging total in a
 * separate entry. A cache hit uses that entry to raise the caller's TotalRecords.
 */
namespace Jallavik.Cms.BusinessObjects.Caching.Settings.DxH
{
    using System.Collections.Generic;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Settings.DxH;

    public class DxHUserConnectionCache : CacheService<IDxHUserConnection>, IDxHUserConnection
    {
        public DxHUserConnectionCache() : base() { }

        public DxHUserConnectionCache(int cacheSeconds): base(cacheSeconds) { }

        public DxHUserConnectionCache(int cacheSeconds, int expirationType): base(cacheSeconds, expirationType) { }

        protected override string KeyPrefix
        {
            get { return "dxhConnectionData:"; }
        }

        #region IDxHUserConnection Member

        public void Add(DxHUserConnectionData dxhUserConnectionData)
        {
            // None of the writes invalidates anything, so items and lists cached earlier are still
            // found after a write.
            this.Service.Add(dxhUserConnectionData);
        }

        public void Update(DxHUserConnectionData dxhUserConnectionData)
        {
            this.Service.Update(dxhUserConnectionData);
        }

        public void Delete(long id)
        {
            this.Service.Delete(id);
        }

        public DxHUserConnectionData GetItem(long id)
        {
            string cacheKey = this.GetCacheKey(id);

            DxHUserConnectionData dxhUserConnectionData = this[cacheKey] as DxHUserConnectionData;

            if (dxhUserConnectionData == null)
            {
                dxhUserConnectionData = this.Service.GetItem(id);
                // The service result is stored as returned, and no segment keys are passed.
                this.CacheItem(cacheKey, dxhUserConnectionData);
            }

            return dxhUserConnectionData;
        }

        public List<DxHUserConnectionData> GetList(Criteria<DxHUserConnectionProperty> criteria)
        {
            string listKey = this.GetCacheKey(criteria);
            var list = this.GetCachedList<DxHUserConnectionData>(listKey);
            string pkey = this.GetPagingInfoTotalRecordsCacheKey(criteria);

            if (list == null)
            {
                list = this.Service.GetList(criteria);
                this.CacheList<DxHUserConnectionData>(list, listKey, this.KeyPrefix, null);

                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    // Only a positive total is kept. With zero, the list is still cached, but a
                    // later hit has no total to restore.
                    this.CacheItem(pkey, criteria.PagingInfo);
                }
            }
            else
            {
                var pagingInfo = this.GetCachedPagingInfo(pkey);
                if (pagingInfo != null && pagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    // For example, a cached 25 replaces a caller's 0, while a caller value of 25
                    // or more is left unchanged.
                    criteria.PagingInfo.TotalRecords = pagingInfo.TotalRecords;
                }
            }

            return list;
        }

        /// <summary>
        /// The ref criteria is passed on as a plain value, so the caller's variable is never
        /// reassigned.
        /// </summary>
        List<DxHUserConnectionData> IDxHUserConnection.GetListRef(ref Criteria<DxHUserConnectionProperty> criteria)
        {
            return this.GetList(criteria);
        }

        #endregion
    }
}
