/*
 * Caches reads of metadata type definitions from the IMetadataTypeManager held in Service. GetItem
 * and GetList check the cache first and store what Service returns on a miss. Add, Update and
 * Delete forward to Service without using any cache key in this class. GetListRef routes to
 * GetList, where a separately stored paging total may raise the caller's TotalRecords on a list
 * hit.
 */
using System.Collections.Generic;
using Jallavik.Cms.Content;
using Jallavik.Cms.Caching;

namespace Jallavik.Cms.BusinessObjects.Caching.Content
{
    public class MetadataTypeCache : CacheService<IMetadataTypeManager>, IMetadataTypeManager
    {
        public MetadataTypeCache()
        {
        }

        public MetadataTypeCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        public MetadataTypeCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        {
        }

        protected override string KeyPrefix
        {
            get 
            {
                return "metadataType"; 
            }
        }

        public ContentMetaData Add(ContentMetaData metadataType)
        {
            return Service.Add(metadataType);
        }

        public ContentMetaData Update(ContentMetaData metadataType)
        {
            return Service.Update(metadataType);
        }

        public void Delete(long metadataTypeId)
        {
            Service.Delete(metadataTypeId);
        }

        public ContentMetaData GetItem(long metadataTypeId)
        {
            // On a miss, or when the stored value is not a ContentMetaData, the item comes from
            // Service and is stored under the same key.
            string key = GetCacheKey(metadataTypeId);
            var cachedItem = this[key] as ContentMetaData;

            if (cachedItem == null)
            {
                cachedItem = Service.GetItem(metadataTypeId );
                CacheItem(key, cachedItem);
            }

            return cachedItem;
        }

        public List<ContentMetaData> GetList(MetadataTypeCriteria criteria)
        {
            string key = this.GetCacheKey(criteria);
            var cachedItems = this.GetCachedList<ContentMetaData>(key);
            // The total has its own key because a cached list does not carry the record count.
            string totalRecordsKey = this.GetPagingInfoTotalRecordsCacheKey(criteria);

            if (cachedItems == null)
            {
                // Service fills the PagingInfo of this same criteria. A positive total is then
                // stored so later cache hits can report it.
                cachedItems = this.Service.GetList(criteria);
                this.CacheList(cachedItems, key, KeyPrefix);

                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    this.CacheItem(totalRecordsKey, criteria.PagingInfo);
                }
            }
            else
            {
                // Example: the caller sends 0 and the cached info says 12, so the caller's
                // criteria ends with 12. A smaller cached total leaves the caller's value as it
                // is.
                var cachedInfo = this.GetCachedPagingInfo(totalRecordsKey );

                // If for some reason the total records is greater
                // in the cached paging info than in the paging info 
                // sent in the criteria, then update the record with
                // the cached records value.
                if (cachedInfo != null &&
                    cachedInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = cachedInfo.TotalRecords;
                }
            }

            return cachedItems;
        }

        /// <summary>
        /// Passes the criteria on without reassigning the ref variable. The total change is visible
        /// through the shared object.
        /// </summary>
        List<ContentMetaData> IMetadataTypeManager.GetListRef(ref MetadataTypeCriteria criteria)
        {
            return this.GetList(criteria);
        }
    }
}
