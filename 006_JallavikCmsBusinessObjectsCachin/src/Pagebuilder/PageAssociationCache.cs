/*
 * Caches page-association lists for page builder pages from the IPageAssociation held in Service.
 * GetList reads a list entry by criteria key. On a miss it asks Service and stores each
 * association under a key built from its page id and language. It then stores the list as the
 * array of those keys, all tagged with two Jallavik segment keys. Update and Delete write through
 * Service first and then invalidate the segment named by that page and language key. While
 * InPreviewMode is set, nothing fetched is stored.
 */
using Jallavik.Cms.BusinessObjects;
using Jallavik.Cms.Common;
using Jallavik.Cms.BusinessObjects.Caching;
using Jallavik.Cms.PageBuilder;
using Jallavik.Cms.Caching;
using System.Collections.Generic;

namespace Jallavik.Cms.BusinessObjects.Caching.Pagebuilder
{
    public class PageAssociationCache : Jallavik.Cms.BusinessObjects.Caching.CacheService<IPageAssociation>, IPageAssociation
    {
        #region constructors
        
        public PageAssociationCache()
            :base()
        {
           
        }        
        
        public PageAssociationCache(int cacheSeconds)
            :base(cacheSeconds)
        {
           
        }

        public PageAssociationCache(int cacheSeconds, int expirationType)
            :base(cacheSeconds, expirationType)
        {
            
        }
        
        #endregion

        #region member functions
        
        /// <summary>
        /// Invalidation follows the write, so an entry re-read from the service before the write
        /// finished is cleared as well.
        /// </summary>
        public void Update(long pageId, int pageLanguage, List<ObjectData> objects)
        {
            Service.Update(pageId, pageLanguage, objects);
            InvalidateCache(pageId, pageLanguage);
        }

        public List<PageAssociationData> GetList(Criteria<PageAssociationProperty> criteria)
        {
            string key = this.GetCacheKey(criteria);
            // Goes through the protected overload below, which reads the list entry via
            // GetCachedGetList.
            var cachedItems = this.GetCachedList(key);
            var totalRecordsKey = this.GetPagingInfoTotalRecordsCacheKey(criteria); 

            if (cachedItems == null)
            {
                cachedItems = Service.GetList(criteria);                
                // This calls the private two-argument CacheList, not the three-argument base form,
                // so items are keyed by page and language.
                this.CacheList(key, cachedItems);

                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    this.CacheItem(totalRecordsKey, criteria.PagingInfo);
                }

            }
            else
            {
                var cachedInfo = this.GetCachedPagingInfo(totalRecordsKey);

                // Example: the caller has TotalRecords 0 and the cached info holds 30, so the
                // caller sees 30. The cached total only ever raises the caller's value.
                if (cachedInfo != null && cachedInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = cachedInfo.TotalRecords;
                }
            }

            return cachedItems;

        }

        List<PageAssociationData> IPageAssociation.GetListRef(ref Criteria<PageAssociationProperty> criteria)
        {
            return GetList(criteria);
        }

        public void Delete(long pageId, int pageLanguage)
        {
            Service.Delete(pageId, pageLanguage);
            InvalidateCache(pageId, pageLanguage);
        }

        #endregion

        #region CacheService overrides

        protected List<PageAssociationData> GetCachedList(string listKey)
        {
            return GetCachedGetList<PageAssociationData>(listKey);
        }
        
        /// <summary>
        /// Items and the list entry are both stored with these two segment keys; PageModelCache
        /// uses the same pair.
        /// </summary>
        protected override List<string> CreateSegmentKeys()
        {
            return new List<string> { "Segment:Jallavik", "Segment:Jallavik:PageBuilder" };
        }
        
        #region private functions

        protected override string KeyPrefix
        {
            // {0} takes the language and the page id is appended: language 1033, page 42 gives
            // "Segment:Jallavik:PageBuilderAsso:Lang:1033:PageId:42".
            get { return "Segment:Jallavik:PageBuilderAsso:Lang:{0}:PageId:"; }
        }

        /// <summary>
        /// Stores each association first and the list of their keys last. Key order follows the
        /// order of the service's list.
        /// </summary>
        private void CacheList(string listKey, IEnumerable<PageAssociationData> list)
        {
            if (InPreviewMode)
            {
                return; // don't cache while previewing
            }
            
            var itemIds = new List<string>();
            foreach (var item in list)
            {
                var itemKey = GetCacheKey(item.PageId, item.PageLanguage);
                // Duplicate page and language pairs are recorded once. With content language 1033,
                // items (42,1033), (42,1033), (7,0) give two keys ending PageId:42 and PageId:7,
                // and the second 42 item is not stored.
                bool itemExists = itemIds.Exists(x => x == itemKey);

                if (!itemExists)
                {
                    itemIds.Add(itemKey);

                    // If an item was updated after this method started,
                    // then don't overwrite the existing cache entry.
                    if (this[itemKey] == null)
                    {
                        this.CacheItem(itemKey, item, CreateSegmentKeys().ToArray());
                    }
                }
            }

            // The list entry holds only item keys, not the association data itself.
            var cacheList = itemIds.ToArray();

        
            // If the list was updated after the get method kicked off, (i.e. this is an older list being cached),
            // then the invalidate dependencies works as designed and this item is "dead on arrival"
            this.CacheItem(listKey, cacheList, CreateSegmentKeys().ToArray());
        }

        private string GetCacheKey(long id, int lang)
        {
            // Language 0 stands for the request's content language. Id 0 leaves the id off, giving
            // the bare prefix for that language, such as "...Lang:1033:PageId:".
            int language = (lang == 0) ? RequestInformation.ContentLanguage : lang;
            var recordId = (id == 0) ? string.Empty : id.ToString();

            return string.Format(KeyPrefix, language) + recordId;
        }

        private void InvalidateCache(long pageId, int pageLanguage)
        {
            // The page and language item key is passed as the segment to invalidate. Language 0
            // here resolves to the request's content language.
            string segmentKey = GetCacheKey(pageId, pageLanguage);
            this.InvalidateCacheSegment(segmentKey);
        }

        #endregion        

        #endregion
    }
}
