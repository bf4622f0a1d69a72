using System.Collections.Generic;
using System.Linq;

using Jallavik.Cms.BusinessObjects.Caching;

namespace Jallavik.Cms.BusinessObjects.Caching.Core.Content
{
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;

    /// <summary>
    /// Defines a library cache class, inherits from the cache service class.
    /// Includes methods to retrieve, save and delete cached library items.
    /// </summary>
    public class LibraryCache : CacheService<ILibraryManager>, ILibraryManager
    {
        /// <summary>
        /// Initializes a new instance of the Jallavik.Cms.BusinessObjects.Caching.LibraryCache class.
        /// </summary>
        public LibraryCache()
            : base()
        {
        }

        /// <summary>
        /// Initializes a new instance of the Jallavik.Cms.BusinessObjects.Caching.LibraryCache class with a specified cache lifetime.
        /// </summary>
        /// <param name="cacheSeconds">Specifies the cache lifetime.</param>
        public LibraryCache(int cacheSeconds)
            : base(cacheSeconds) { }

        /// <summary>
        /// Initializes a new instance of the Jallavik.Cms.BusinessObjects.Caching.LibraryCache class with specified cache
        /// lifetime and expiration methodology.
        /// </summary>
        /// <param name="cacheSeconds">Specifies the cache lifetime.</param>
        /// <param name="expirationType">Specifies the expiration methodology.</param>
        public LibraryCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType) { }

        /// <summary>
        /// Gets the prefix which indentifies entries pertaining to the Library module.
        /// </summary>
        protected override string KeyPrefix
        {
            // This prefix matches the second entry of CreateSegmentKeys. It has no trailing colon,
            // so the content-id key adds its own separator.
            get { return "Segment:Jallavik:Library"; }
        }

        /// <summary>
        /// Adds a given libraryItem.
        /// </summary>
        /// <param name="libraryData">Specifies the libraryItem to add.</param>
        /// <returns>library item information if the operation is successful.</returns>
        public LibraryData Add(LibraryData libraryData)
        {
            LibraryData returnValue = Service.Add(libraryData);
            // The key comes from the id on the object passed in, not from the returned object, and
            // it is cleared only after the service call returns.
            InvalidateCacheSegment(GetCacheKey(libraryData.Id));

            return returnValue;
        }

        /// <summary>
        /// Updates a libraryItem with the provided information.
        /// </summary>
        /// <param name="libraryData">The information to update.</param>
        /// <returns>Updated library item information if the operation is successful.</returns>
        public LibraryData Update(LibraryData libraryData)
        {
            LibraryData returnValue = Service.Update(libraryData);
            InvalidateCacheSegment(GetCacheKey(libraryData.Id));

            return returnValue;
        }

        /// <summary>
        /// Deletes the library item with the given identifier.
        /// </summary>
        /// <param name="id">Specifies the library item identifier.</param>
        public void Delete(long id)
        {
            Service.Delete(id);
            // Clearing the item's key also reaches the GetLibraryItemByContentId entries, which
            // list that key as required.
            InvalidateCacheSegment(GetCacheKey(id));
        }

        /// <summary>
        /// Retrieves library item information with the given identifier.
        /// </summary>
        /// <param name="id">Specifies the required library item identifier.</param>
        /// <returns>The specified library item information if the operation is successful.</returns>
        public LibraryData GetItem(long id)
        {
            string cacheKey = GetCacheKey(id);
            // A miss, or a key holding another type, gives null and falls through to the service.
            LibraryData returnValue = this[cacheKey] as LibraryData;

            if (returnValue == null)
            {
                returnValue = Service.GetItem(id);
                CacheItem(cacheKey, returnValue, CreateSegmentKeys());
            }
            return returnValue;

        }

        /// <summary>
        /// Retrieves a list of library items matching the given criteria.
        /// </summary>
        /// <param name="criteria">Specifies a criteria object with which to filter the results.</param>
        /// <returns>A list of library items matching the given criteria if the operation is successful.</returns>
        public List<LibraryData> GetList(LibraryCriteria criteria)
        {
            string listKey = this.GetCacheKey(criteria);
            List<LibraryData> returnVal = this.GetCachedList<LibraryData>(listKey);
            // The total is stored apart from the list because a cache hit skips the service call
            // that would set it on the criteria.
            string totalRecordsCacheKey = this.GetPagingInfoTotalRecordsCacheKey(criteria);
            if (returnVal == null)
            {
                returnVal = this.Service.GetList(criteria);
                this.CacheList(listKey, returnVal);
                // Zero totals are not stored, so an empty result leaves no paging entry.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    this.CacheItem(totalRecordsCacheKey, criteria.PagingInfo);
                }
            }
            else
            {
                // if there is a cached record for paging info, use it:
                PagingInfo cachedPagingInfo = this.GetCachedPagingInfo(totalRecordsCacheKey);
                // The larger total wins. Example: the caller passes 0 and the cached total is 25,
                // so the caller receives 25.
                if (cachedPagingInfo != null && cachedPagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = cachedPagingInfo.TotalRecords;
                }
            }
            return returnVal;
        }

        List<LibraryData> ILibraryManager.GetListRef(ref LibraryCriteria criteria)
        {
            return this.GetList(criteria);
        }


        /// <summary>
        /// Stores a given list of library items.
        /// </summary>
        /// <param name="listKey">Specifies the list cache key.</param>
        /// <param name="list">Specifies the list of library items to cache.</param>
        public void CacheList(string listKey, List<LibraryData> list)
        {
            List<string> keys = CreateSegmentKeys();
            // Every item's key is appended with no duplicate check; an empty list leaves only the
            // module segments.
            keys.AddRange(list.Select<LibraryData, string>((data) => GetCacheKey(data.Id)));

            base.CacheList(list, listKey, KeyPrefix,keys.ToArray());
        }

        /// <summary>
        /// Retrieves a library item with the given content identifier and language identifier.
        /// </summary>
        /// <param name="contentId">Specifies the requested content identifier.</param>
        /// <param name="languageId">Specifies the requested language identifier. Set to -1 to return all languages.</param>
        /// <returns>The specified library item information if the operation is successful.</returns>
        public LibraryData GetLibraryItemByContentId(long contentId, int languageId = -9999)
        {
            // The language id is part of the key, so the default -9999 and -1 are cached
            // separately. Example: content 55 with the default gives
            // "Segment:Jallavik:Library:contentId:55:lang:-9999".
            string cacheKey = KeyPrefix + ":contentId:" + contentId + ":lang:" + languageId;
            LibraryData returnValue = this[cacheKey] as LibraryData;
            if (returnValue != null)
            {
                return returnValue;
            }

            // This is reached only on a miss; a hit has already returned without calling the
            // service.
            returnValue = Service.GetLibraryItemByContentId(contentId, languageId);
            if (returnValue == null)
            {
                return null;
            }

            List<string> requireSegmentKeys = CreateSegmentKeys();
            // The entry also requires the item's own key, which is the key that Update and Delete
            // clear.
            requireSegmentKeys.Add(GetCacheKey(returnValue.Id));
            CacheItem(cacheKey, returnValue, requireSegmentKeys);

            return returnValue;
        }

        /// <summary>
        /// Creates a list of parent segment keys.
        /// </summary>
        /// <returns>A list of parent segment keys.</returns>
        protected override List<string> CreateSegmentKeys()
        {
            // A new list is returned on each call, so CacheList and the item lookups can append
            // keys without affecting one another.
            return new List<string>()
            {
                {"Segment:Jallavik"}
                , {"Segment:Jallavik:Library"}
            };
        }
    }
}
