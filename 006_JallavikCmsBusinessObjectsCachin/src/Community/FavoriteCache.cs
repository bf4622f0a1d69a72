using System.Collections.Generic;
using System.Linq;

using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Community;

namespace Jallavik.Cms.BusinessObjects.Caching.Community
{
    /// <summary>
    /// Defines a favorite cache class, inherits from the cache service class.
    /// Includes methods to retrieve, save and delete cached favorites.
    /// </summary>
    public class FavoriteCache : CacheService<IFavoriteManager>, IFavoriteManager
    {
        /// <summary>
        /// Initializes a new instance of the Jallavik.Cms.BusinessObjects.Caching.FavoriteCache class.
        /// </summary>
        public FavoriteCache()
            : base()
        { }

        /// <summary>
        /// Initializes a new instance of the Jallavik.Cms.BusinessObjects.Caching.FavoriteCache class with a specified cache lifetime.
        /// </summary>
        /// <param name="cacheSeconds">Specifies the cache lifetime.</param>
        public FavoriteCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        /// <summary>
        /// Initializes a new instance of the Jallavik.Cms.BusinessObjects.Caching.FavoriteCache class with specified cache
        /// lifetime and expiration methodology.
        /// </summary>
        /// <param name="cacheSeconds">Specifies the cache lifetime.</param>
        /// <param name="expirationType">Specifies the expiration methodology.</param>
        public FavoriteCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        { }

        /// <summary>
        /// Gets the prefix which indentifies entries pertaining to the Favorite module.
        /// </summary>
        protected override string KeyPrefix
        {
            get
            {
                // The trailing colon separates the prefix from the id in GetCacheKey(long,
                // FavoriteType).
                return "favorite:";
            }
        }

        /// <summary>
        /// Adds a given favorite item.
        /// </summary>
        /// <param name="favoriteData">Specifies the favorite item to add.</param>
        /// <returns>Favorite item information if the operation is successful.</returns>
        public FavoriteItemData Add(FavoriteItemData favoriteData)
        {
            // Add passes straight to the service and clears no cached items or lists.
            return Service.Add(favoriteData);
        }

        /// <summary>
        /// Updates a favorite with the provided information.
        /// </summary>
        /// <param name="favoriteData">The information to update.</param>
        /// <returns>Updated favorite information if the operation is successful.</returns>
        public FavoriteItemData Update(FavoriteItemData favoriteData)
        {
            FavoriteItemData ret = Service.Update(favoriteData);
            // The cached entries are dropped: the one GetItem reads (by object id and type) and
            // the one a cached list holds (by the favorite's own id).
            InvalidateCacheSegment(GetCacheKey(favoriteData.ObjectId, favoriteData.ObjectType));
            InvalidateCacheSegment(KeyPrefix + favoriteData.Id);
            return ret;
        }

        /// <summary>
        /// Deletes the favorite with the given identifier.
        /// </summary>
        /// <param name="favoriteId">Specifies the favorite identifier.</param>
        /// <param name="type">Specifies the enumeration type.</param>
        public void Delete(long favoriteId, FavoriteType type)
        {
            // The favorite is read first, because cached lists hold it under its own id, not
            // under the object id given here.
            FavoriteItemData favoriteData = GetItem(favoriteId, type);
            Service.Delete(favoriteId, type);
            InvalidateCacheSegment(GetCacheKey(favoriteId, type));
            if (favoriteData != null)
            {
                InvalidateCacheSegment(KeyPrefix + favoriteData.Id);
            }
        }

        /// <summary>
        /// Retrieves the favorite item with the given identifier and type.
        /// </summary>
        /// <param name="favoriteId">Specifies the required favorite identifier.</param>
        /// <param name="type">Specifies the enumeration type.</param>
        /// <returns>The specified favorite item information if the operation is successful.</returns>
        public FavoriteItemData GetItem(long favoriteId, FavoriteType type)
        {
            string cacheKey = GetCacheKey(favoriteId, type);
            // A miss, or a key holding another type, gives null and falls through to the service.
            FavoriteItemData returnvalue = this[cacheKey] as FavoriteItemData;
            if (returnvalue == null)
            {
                returnvalue = Service.GetItem(favoriteId, type);
                this.CacheItem(cacheKey, returnvalue);
            }

            return returnvalue;
        }

        /// <summary>
        /// Retrieves a list of favorite items matching the given criteria.
        /// </summary>
        /// <param name="criteria">Specifies a criteria object with which to filter the results.</param>
        /// <returns>A list of favorite items matching the given criteria if the operation is successful.</returns>
        public List<FavoriteItemData> GetList(FavoriteItemCriteria criteria)
        {
            string listkey = GetCacheKey(criteria);
            List<FavoriteItemData> returnVal = GetCachedList(listkey);
            // The total is stored apart from the list because a cache hit skips the service call
            // that would set it on the criteria.
            string totalRecordsCacheKey = GetPagingInfoTotalRecordsCacheKey(criteria);
            if (returnVal == null)
            {
                returnVal = Service.GetList(criteria);
                CacheList(returnVal, listkey);
                // Zero totals are not stored, so an empty result leaves no paging entry.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(totalRecordsCacheKey, criteria.PagingInfo);
                }
            }
            else
            {
                // if there is a cached record for paging info, use it:
                PagingInfo cachedPagingInfo = GetCachedPagingInfo(totalRecordsCacheKey);
                // The larger total wins. Example: the caller passes 0 and the cached total is 17,
                // so the caller receives 17.
                if (cachedPagingInfo != null && cachedPagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = cachedPagingInfo.TotalRecords;
                }
            }

            return returnVal;
        }

        /// <summary>
        /// The ref argument is never reassigned; this only forwards to GetList.
        /// </summary>
        List<FavoriteItemData> IFavoriteManager.GetListRef(ref FavoriteItemCriteria criteria)
        {
            return GetList(criteria);
        }

        /// <summary>
        /// Stores a list of favorite items.
        /// </summary>
        /// <param name="list">Specifies the list of favorites to store.</param>
        /// <param name="listKey">Specifies the list key.</param>
        private void CacheList(List<FavoriteItemData> list, string listKey)
        {
            // Every favorite list is stored under this module's prefix.
            base.CacheList(list, listKey, KeyPrefix);
        }

        /// <summary>
        /// Retrieves a list of favorite items that match the given cache key.
        /// </summary>
        /// <param name="listKey">Specifies a list cache key.</param>
        /// <returns>A list of favorite items matching the given list cache key if the operation is successful.</returns>
        protected List<FavoriteItemData> GetCachedList(string listKey)
        {
            return base.GetCachedList<FavoriteItemData>(listKey);
        }

        #region Private methods

        private string GetCacheKey(long favoriteId, Common.FavoriteType type)
        {
            // The type is part of the key, so one id with two favorite types gets two separate
            // entries, and so is the user, as the service finds only the current user's
            // favorites. Example: id 42 gives "favorite:42:type:" followed by the enum member's
            // name, ":user:" and the user id.
            return KeyPrefix + favoriteId + ":type:" + type.ToString() + ":user:" + RequestInformation.UserId;
        }
        #endregion
    }
}
