using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.BusinessObjects.Caching.Settings
{
    /// <summary>
    /// Provides caching functions for CustomPropertyObject.
    /// </summary>
    public class CustomPropertyObjectCache : CacheService<Jallavik.Cms.Core.CustomProperty.ICustomPropertyObject>, Jallavik.Cms.Core.CustomProperty.ICustomPropertyObject
    {
        /// <summary>
        /// Initializes a new instance of the CustomPropertyObjectCache class.
        /// </summary>
        public CustomPropertyObjectCache()
            : base()
        {
        }

        /// <summary>
        /// Initializes a new instance of the CustomPropertyObjectCache class.
        /// </summary>
        /// <param name="cacheSeconds">The cache.</param>
        public CustomPropertyObjectCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        /// <summary>
        /// Initializes a new instance of the CustomPropertyObjectCache class.
        /// </summary>
        /// <param name="cacheSeconds">Amount of seconds until the object expires.</param>
        /// <param name="expirationType">Expiration type for setting cache expiration time.</param>
        public CustomPropertyObjectCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        {
        }

        /// <summary>
        /// Adds CustomPropertyObject to this type.
        /// </summary>
        /// <param name="CustomPropertyObjectData">Type to add.</param>
        /// <returns>The CustomPropertyObject added.</returns>
        public CustomPropertyObjectData Add(CustomPropertyObjectData CustomPropertyObjectData)
        {
            InvalidateCache(CustomPropertyObjectData);
            InvalidateCacheSegment("Segment:Jallavik:CustomPropertyObject");
            // The key comes from the incoming ObjectId, LanguageId, CmsObjectType and PropertyId,
            // and is cleared before the service adds the item.
            return base.Service.Add(CustomPropertyObjectData);
        }

        /// <summary>
        /// Updates this type.
        /// </summary>
        /// <param name="CustomPropertyObjectData">Type to update.</param>
        /// <returns>The updated type element.</returns>
        public CustomPropertyObjectData Update(CustomPropertyObjectData CustomPropertyObjectData)
        {
            // Cleared after the write, under the key built from the incoming data.
            CustomPropertyObjectData data = base.Service.Update(CustomPropertyObjectData);

            // Remove the previously cached element.
            InvalidateCache(CustomPropertyObjectData);

            return data;
        }

        /// <summary>
        /// Retrieves a specific type.
        /// </summary>
        /// <param name="objectId">Primary key.</param>
        /// <param name="propertyId">Primary key.</param>
        /// <returns>The requested CustomPropertyObject.</returns>
        public CustomPropertyObjectData GetItem(long objectId, int languageId, EkEnumeration.CustomPropertyObjectType cmsObjectType, long propertyId)
        {
            // Object 42, language 1033, type value 3 and property 7 give
            // "Segment:Jallavik:CustomPropertyObjectItem:id:42:langId:1033:type:3:pid:7".
            string key = GetCacheKey(objectId, languageId, cmsObjectType, propertyId);
            CustomPropertyObjectData item = base[key] as CustomPropertyObjectData;

            if (item == null)
            {
                item = base.Service.GetItem(objectId, languageId, cmsObjectType, propertyId);

                // A null result is not cached, so a missing value reaches the service on each
                // call.
                if (item != null)
                {
                    List<string> segments = CreateSegmentKeys();
                    CacheItem(key, item, segments);
                }
            }

            return item;
        }
       
        public List<CustomPropertyObjectData> GetList(long objectId, int languageId, EkEnumeration.CustomPropertyObjectType cmsObjectType, PagingInfo paging)
        {
            // The list key holds object, language, type and paging, but no property id.
            string listKey = GetCacheKey(objectId, languageId, cmsObjectType, paging);
            List<CustomPropertyObjectData> list = GetCachedList(listKey);

            if (list == null)
            {
                list = base.Service.GetList(objectId, languageId, cmsObjectType, paging);
                // Empty or null results are not cached, so an object with no values queries the
                // service every time.
                if (list != null && list.Count > 0)
                {
                    CacheList(listKey,list);
                }
            }

            return list;
        }

        public void Delete(long objectId, int languageId, EkEnumeration.CustomPropertyObjectType cmsObjectType, long propertyId)
        {
            base.Service.Delete(objectId, languageId, cmsObjectType, propertyId);

            // Only the single value key is cleared. A cached list holding that key returns null,
            // and so refetches, once the item is gone.
            InvalidateCacheSegment(GetCacheKey(objectId, languageId, cmsObjectType, propertyId));
        }

        #region Private Helpers

        /// <summary>
        /// Ret CustomPropertyObject list from cache.
        /// </summary>
        /// <param name="listKey">Cache key for list.</param>
        /// <returns>Collection of CustomPropertyObject objects.</returns>
        protected List<CustomPropertyObjectData> GetCachedList(string listKey)
        {
            return GetCachedGetList(listKey);
        }

        /// <summary>
        /// Creates a list of segment keys for the cache.
        /// </summary>
        /// <returns>Segment cache key.</returns>
        protected override List<string> CreateSegmentKeys()
        {
            return new List<string> { "Segment:Jallavik", "Segment:Jallavik:CustomPropertyObject" };
        }

        private void CacheList(string listKey, IEnumerable<CustomPropertyObjectData> list)
        {
            if (InPreviewMode) return; //do not cache items in preview mode
            List<string> groupKeys = new List<string>();

            // The list itself is stored as an array of item keys, with each item cached under its
            // own key.
            foreach (CustomPropertyObjectData item in list)
            {
                String key = GetCacheKey(item.ObjectId, item.LanguageId, item.CmsObjectType,item.PropertyId);
                bool exists = groupKeys.Exists(delegate(string x)
                {
                    return x == key;
                });

                if (!exists)
                {
                    groupKeys.Add(key);

                    // An item already in the cache is not overwritten, so the cached copy is kept
                    // over the one in this list.
                    if (base[key] == null) base.CacheItem(key, item, this.CreateSegmentKeys().ToArray());
                }
            }

            base.CacheItem(listKey, groupKeys.ToArray(), this.CreateSegmentKeys().ToArray());
        }

        #region Get List Helpers

        private string GetCacheKey(long contentId, int lang, EkEnumeration.CustomPropertyObjectType cmsObjectType, PagingInfo paging)
        {
            // The type part is the enum's hash code, which for an int-based enum is its numeric
            // value. Page 2 with 20 per page adds ":page:2:pages:20"; paging must not be null.
            return GetCacheKey(contentId, lang) + ":type:" + cmsObjectType.GetHashCode() + ":page:" + paging.CurrentPage + ":pages:" + paging.RecordsPerPage;
        }

        private string GetCacheKey(long contentId, int lang, EkEnumeration.CustomPropertyObjectType cmsObjectType, long propertyId)
        {
            return GetCacheKey(contentId, lang) + ":type:" + cmsObjectType.GetHashCode() + ":pid:" + propertyId;
        }

        private string GetCacheKey(long id, int lang)
        {
            int uiLanguage = lang == 0 ? this.RequestInformation.ContentLanguage : lang;
            string key = id == 0 ? string.Empty : id.ToString();

            // Language 0 falls back to the request's content language. Id 0 leaves the id empty,
            // as in "Segment:Jallavik:CustomPropertyObjectItem:id::langId:1033".
            return KeyPrefix + "id:" + key + ":langId:" + uiLanguage;
        }

        #endregion

        /// <summary>
        /// Returns the cache key that will be used to cache the object.
        /// </summary>
        protected override string KeyPrefix
        {
            get
            {
                return "Segment:Jallavik:CustomPropertyObjectItem:";
            }
        }

        #endregion

        private void InvalidateCache(CustomPropertyObjectData CustomPropertyObjectData)
        {
            string key = GetCacheKey(CustomPropertyObjectData.ObjectId, CustomPropertyObjectData.LanguageId, CustomPropertyObjectData.CmsObjectType,CustomPropertyObjectData.PropertyId);
            InvalidateCacheSegment(key);
        }

        #region private help methods
        /// <summary>
        /// Rebuilds a list from the stored array of item keys. If any single item has been evicted,
        /// the whole list counts as a miss and null is returned. A stored empty array gives an
        /// empty list, which counts as a hit.
        /// </summary>
        private List<CustomPropertyObjectData> GetCachedGetList(string listKey)
        {
            List<CustomPropertyObjectData> items = null;

            IEnumerable<string> listIDs = base[listKey] as IEnumerable<string>;

            if (listIDs != null)
            {
                items = new List<CustomPropertyObjectData>();

                foreach (string key in listIDs)
                {
                    CustomPropertyObjectData item = base[key] as CustomPropertyObjectData;

                    if (item == null)
                    {
                        return null;
                    }

                    items.Add(item);
                }
            }
            return items;
        }
        #endregion
    }
}
