/*
 * Adds caching to IDxHMapping reads only. GetItem and GetList serve from the cache and fill it on
 * a miss. Add, Update and Delete go straight to the wrapped Service without dropping any cached
 * entry. The CMS mapping methods are plain pass-throughs and are never cached. GetList stores the
 * list under a criteria key and, when the service reports records, stores the paging total under a
 * second key that later hits read back.
 */
namespace Jallavik.Cms.BusinessObjects.Caching.Settings.DxH
{
    using System.Collections.Generic;
    using Jallavik.Cms.Settings.DxH;

    public class DxHMappingCache : CacheService<IDxHMapping>, IDxHMapping
    {
        public DxHMappingCache() : base() { }

        public DxHMappingCache(int cacheSeconds): base(cacheSeconds) { }

        public DxHMappingCache(int cacheSeconds, int expirationType): base(cacheSeconds, expirationType) { }

        protected override string KeyPrefix
        {
            get { return "DxhMappingData:"; }
        }

        #region IDxHMapping Member
        public DxHMappingData Add(DxHMappingData DxhMappingData)
        {
            // Neither this method nor Update or Delete invalidates anything, so entries cached by
            // GetItem and GetList stay in place after writes.
            return this.Service.Add(DxhMappingData);
        }

        public DxHMappingData Update(DxHMappingData DxhMappingData)
        {
            return this.Service.Update(DxhMappingData);
        }

        public void Delete(long id)
        {
            this.Service.Delete(id);
        }

        public DxHMappingData GetItem(long id)
        {
            string cacheKey = this.GetCacheKey(id);

            DxHMappingData DxhMappingData = this[cacheKey] as DxHMappingData;

            if (DxhMappingData == null)
            {
                DxhMappingData = this.Service.GetItem(id);
                // The service result is stored as returned, under the id key built from the
                // "DxhMappingData:" prefix.
                this.CacheItem(cacheKey, DxhMappingData);
            }

            return DxhMappingData;
        }

        public List<DxHMappingData> GetList(DxHMappingCriteria criteria)
        {
            string listKey = this.GetCacheKey(criteria);
            var list = this.GetCachedList<DxHMappingData>(listKey);
            string pkey = this.GetPagingInfoTotalRecordsCacheKey(criteria);

            if (list == null)
            {
                list = this.Service.GetList(criteria);
                // The list is cached through the base prefix-based overload, with KeyPrefix and no
                // further argument.
                this.CacheList<DxHMappingData>(list, listKey, this.KeyPrefix, null);

                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    this.CacheItem(pkey, criteria.PagingInfo);
                }
            }
            else
            {
                var pagingInfo = this.GetCachedPagingInfo(pkey);
                // Only a larger total is restored. If the paging entry is gone while the list is
                // still cached, the caller's own total is left as it was.
                if (pagingInfo != null && pagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = pagingInfo.TotalRecords;
                }
            }

            return list;
        }

        /// <summary>
        /// The ref criteria is forwarded by value, so the caller's variable is never reassigned.
        /// </summary>
        List<DxHMappingData> IDxHMapping.GetListRef(ref DxHMappingCriteria criteria)
        {
            return this.GetList(criteria);
        }

        public DxHCmsMappingData SaveCmsMappings(DxHCmsMappingData dxhcmsMappingData)
        {
            return this.Service.SaveCmsMappings(dxhcmsMappingData);
        }

        public void DeleteCmsMappings(DxHCmsMappingData dxhcmsMappingData)
        {
            this.Service.DeleteCmsMappings(dxhcmsMappingData);
        }

        /// <summary>
        /// Both GetCmsMappingList overloads call the service every time.
        /// </summary>
        public List<DxHCmsMappingData> GetCmsMappingList(long mapId)
        {
            return this.Service.GetCmsMappingList(mapId);
        }

        public List<DxHCmsMappingData> GetCmsMappingList(DxHCmsMappingCriteria criteria)
        {
            return this.Service.GetCmsMappingList(criteria);
        }
        #endregion
    }
}
