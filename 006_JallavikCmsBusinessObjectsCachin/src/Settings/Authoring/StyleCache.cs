/*
 * Serves style lookups by id and list queries from the cache, and calls the wrapped Service only
 * on a miss. Every entry this class caches is tagged with the same two segment keys. The second of
 * these keys is also KeyPrefix, so invalidating that one segment reaches both single items and
 * cached lists. Add and Update drop a style's own keys through InvalidateCache before calling the
 * service, and Add also clears the whole prefix segment. Delete drops the id's segment after the
 * service call. GetList keeps a query's paging total in a separate entry, so a cached list can
 * still report how many records exist.
 */
namespace Jallavik.Cms.BusinessObjects.Caching.Settings.Authoring
{
    using System.Collections.Generic;
    using Jallavik.Cms.Settings.Authoring;

	public class StyleCache : CacheService<IStyleManager>, IStyleManager
    {
        public StyleCache() : base() { }

        public StyleCache(int cacheSeconds): base(cacheSeconds) { }

        public StyleCache(int cacheSeconds, int expirationType): base(cacheSeconds, expirationType) { }

        #region IStyleManager Members

        public StyleData Add(StyleData folderData)
        {
            this.InvalidateCache(folderData);
            // KeyPrefix is one of the tags on every entry this class caches, so this drops all
            // cached styles and lists, and a list cached before the add is rebuilt with the new
            // style.
            this.InvalidateCacheSegment(this.KeyPrefix);
            return this.Service.Add(folderData);
        }

        public StyleData Update(StyleData folderData)
        {
            // Unlike Add, the prefix segment is left alone here, so only entries tagged with this
            // style's own keys are dropped.
            this.InvalidateCache(folderData);
            return this.Service.Update(folderData);
        }

        public void Delete(long folderId)
        {
            this.Service.Delete(folderId);
            // This runs after the service delete and covers only this id's key segment, not the
            // ":style:" key that InvalidateCache also drops.
            this.InvalidateCacheSegment(this.GetCacheKey(folderId));
        }

        public StyleData GetItem(long styleId)
        {
            string cacheKey = this.GetCacheKey(styleId);

            StyleData styleData = this[cacheKey] as StyleData;

            if (styleData == null)
            {
                // Tagging the entry with the shared segment keys lets Add's prefix invalidation
                // reach single items as well as lists.
                var segmentKeys = this.CreateSegmentKeys();
                styleData = this.Service.GetItem(styleId);
                this.CacheItem(cacheKey, styleData, segmentKeys);
            }

            return styleData;
        }

        public List<StyleData> GetList(StyleCriteria criteria)
        {
            string listKey = this.GetCacheKey(criteria);
            var list = this.GetCachedList<StyleData>(listKey);
            string pkey = this.GetPagingInfoTotalRecordsCacheKey(criteria);

            if (list == null)
            {
                list = this.Service.GetList(criteria);
                this.CacheList(listKey, list);
                // The service call fills in criteria.PagingInfo.TotalRecords. A total of zero is
                // not stored, so a later hit has nothing to restore.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    this.CacheItem(pkey, criteria.PagingInfo);
                }
            }
            else
            {
                // A cache hit skips the service, so the total the service would have written is
                // read back from its own entry. It only ever raises the value: with 0 from the
                // caller and 120 cached, the result is 120, while a caller's 150 stays 150.
                var pagingInfo = this.GetCachedPagingInfo(pkey);
                if (pagingInfo != null && pagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = pagingInfo.TotalRecords;
                }
            }

            return list;
        }

        #endregion

        /// <summary>
        /// A new list is returned on each call, so CacheList can add item keys to it without
        /// changing the keys other entries get.
        /// </summary>
        protected override List<string> CreateSegmentKeys()
        {
            return new List<string>
            {
                "Segment:Jallavik",
                "Segment:Jallavik:FolderData:",
            };
        }

        protected override string KeyPrefix
        {
            get
            {
                return "Segment:Jallavik:FolderData:";
            }
        }

        /// <summary>
        /// Example: id 42 gives "Segment:Jallavik:FolderData:42".
        /// </summary>
        protected override string GetCacheKey(long folderId)
        {
            return this.KeyPrefix + folderId;
        }

        /// <summary>
        /// The descriptor is built by hand here. Each item's key joins the full set once: ids 5, 5,
        /// 7 give Items for the keys ending in 5 and 7 and a full set of four keys, because the
        /// second 5 is skipped. RequiredSegmentKeys gets a fresh copy, so it holds only the two
        /// shared keys.
        /// </summary>
        private void CacheList(string listKey, IEnumerable<StyleData> list)
        {
            var cacheListDescriptor = new CacheListDescriptor<StyleData>();
            var fullSetCacheSegmentKeys = this.CreateSegmentKeys();

            foreach (var styleData in list)
            {
                var key = this.GetCacheKey(styleData.Id);
                if (!fullSetCacheSegmentKeys.Exists((x) => x == key))
                {
                    fullSetCacheSegmentKeys.Add(key);
                    cacheListDescriptor.Items.Add(key, styleData);
                }
            }

            cacheListDescriptor.ListKey = listKey;
            cacheListDescriptor.RequiredSegmentKeys = this.CreateSegmentKeys().ToArray();
            cacheListDescriptor.FullSetCacheSegmentKeys = fullSetCacheSegmentKeys.ToArray();

            base.CacheList(cacheListDescriptor);
        }

        private void InvalidateCache(StyleData styleData)
        {
            string cacheKey = this.GetCacheKey(styleData.Id);
            // For id 42 this drops "Segment:Jallavik:FolderData:42" and
            // "Segment:Jallavik:FolderData:42:style:".
            this.InvalidateCacheSegment(cacheKey);
            this.InvalidateCacheSegment(cacheKey + ":style:");
        }
    }
}
