/*
 * Wraps an IAssetManager service with a read-through cache. Add, Update and Delete go straight to
 * the wrapped service. Single-item and list reads first look up keys that begin with KeyPrefix and
 * fall back to the service on a miss, storing what it returns. List reads also cache the
 * criteria's paging info so that a cached list can still report a total record count.
 */
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using static Jallavik.Cms.ObjectFactory;

namespace Jallavik.Cms.BusinessObjects.Caching.Content
{
    /// <summary>
    /// Content Asset cache
    /// </summary>
    internal class AssetCache : CacheService<IAssetManager>, IAssetManager
    {
        protected override string KeyPrefix
        {
            get { return "content:"; }
        }

        #region IAssetManager members
        public ContentAssetData Add(ContentAssetData asset)
        {
            return Service.Add(asset);
        }

        public ContentAssetData Update(ContentAssetData asset)
        {
            return Service.Update(asset);
        }

        public void Delete(long id)
        {
            Service.Delete(id);
        }

        public ContentAssetData GetItem(long id, bool returnMetadata = false)
        {
            // The key includes the metadata flag, so the plain and metadata versions of one asset
            // are cached separately. For example, id 42 with metadata gives
            // "content:42:meta:True".
            string cacheKey = GetCacheKey(id, returnMetadata);
            var asset = this[cacheKey] as ContentAssetData;
            if (null == asset)
            {
                asset = Service.GetItem(id, returnMetadata);
                CacheItem(cacheKey, asset);
            }

            return asset;
        }

        public List<ContentAssetData> GetList(AssetCriteria criteria)
        {
            string cacheKey = GetCacheKey(criteria);
            List<ContentAssetData> retList = GetCachedList(cacheKey);
            string totalRecCacheKey = GetPagingInfoTotalRecordsCacheKey(criteria);

            if (null == retList)
            {
                retList = Service.GetList(criteria);
                CacheList(retList, cacheKey);

                // Paging info is cached only when the service reported a positive total, so a zero
                // total is never stored.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(totalRecCacheKey, criteria.PagingInfo);
                }
            }
            else
            {
                PagingInfo pagingInfo = GetCachedPagingInfo(totalRecCacheKey);
                // On a cache hit the service never fills in the criteria. The caller's total is
                // raised to the cached total but never lowered.
                if (null != pagingInfo && pagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = pagingInfo.TotalRecords;
                }
            }

            return retList;
        }

        List<ContentAssetData> IAssetManager.GetListRef(ref AssetCriteria criteria)
        {
            // Delegates to GetList without assigning a new criteria to the ref parameter.
            return GetList(criteria);
        }
        #endregion

        #region Private members
        private string GetCacheKey(long contentId, bool returnMeta)
        {
            return KeyPrefix + contentId + ":meta:" + returnMeta;
        }

        private void CacheList(List<ContentAssetData> list, string listKey)
        {
            // The whole list is skipped if any asset is private. An empty list contains no private
            // assets and is cached.
            bool ignore = false;
            foreach (ContentAssetData asset in list)
            {
                if (asset.IsPrivate)
                {
                    ignore = true;
                    break;
                }
            }
            
            // If one or more items are private, don't cache the list
            if (ignore)
            {
                return;
            }

            base.CacheList(list, listKey, KeyPrefix);
        }

        protected List<ContentAssetData> GetCachedList(string listKey)
        {
            return base.GetCachedList<ContentAssetData>(listKey);
        }
        #endregion
    }
}
