using System;
using System.Collections.Generic;

using Jallavik.Cms.Common;
using Jallavik.Cms.Community;

namespace Jallavik.Cms.BusinessObjects.Caching.Community
{
    /// <summary>
    /// Caching Methods for the IFavoriteTaxonomyManager
    /// </summary>
    public class FavoriteTaxonomyCache : CacheService<IFavoriteTaxonomyManager>, IFavoriteTaxonomyManager
    {
        #region Constructors

        /// <summary>
        /// Creates a new instance without setting a cache expiration.
        /// </summary>
        public FavoriteTaxonomyCache() { }

        /// <summary>
        /// Initializes a new instance of the FavoriteTaxonomyCache
        /// </summary>
        /// <param name="cacheSeconds">How many seconds until the cached data expires</param>
        public FavoriteTaxonomyCache(int cacheSeconds) : base(cacheSeconds) { }

        /// <summary>
        /// Initializes a new instance of the FavoriteTaxonomyCache
        /// </summary>
        /// <param name="cacheSeconds">How many seconds until the cached data expires</param>
        /// <param name="expirationType">Type of cache expiration</param>
        public FavoriteTaxonomyCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType) { }

        #endregion

        #region Properties

        protected override string KeyPrefix
        {
            // Key prefix for the helpers below. GetTree writes the same text literally in its own
            // key.
            get { return "favoriteTaxonomy:"; }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Adds a favorite folder
        /// </summary>
        /// <param name="favoriteFolderData">the folder to add</param>
        /// <returns>the new folder</returns>
        public FavoriteTaxonomyData Add(FavoriteTaxonomyData favoriteFolderData)
        {
            // Add, Update and Delete pass straight to the service; no cache entry is touched here.
            return this.Service.Add(favoriteFolderData);
        }

        /// <summary>
        /// Updates a favoriteFolderData
        /// </summary>
        /// <param name="favoriteFolderData">the folder to update</param>
        /// <returns>the updated folder</returns>
        public FavoriteTaxonomyData Update(FavoriteTaxonomyData favoriteFolderData)
        {
            return this.Service.Update(favoriteFolderData);
        }

        /// <summary>
        /// Deletes a favorite folder
        /// </summary>
        /// <param name="id">id of the folder to delete</param>
        public void Delete(long id)
        {
            this.Service.Delete(id);
        }

        /// <summary>
        /// Get a specific folder by Id
        /// </summary>
        /// <param name="id">the id of the folder</param>
        /// <returns>the requested folders</returns>
        public FavoriteTaxonomyData GetItem(long id)
        {
            string cacheKey = GetCacheKey(id);

            // A missing entry, or one of another type, reads as null and falls through to the
            // service.
            FavoriteTaxonomyData folderData = this.CacheManager[cacheKey] as FavoriteTaxonomyData;

            if (folderData == null)
            {
                folderData = this.Service.GetItem(id);
                CacheItem(cacheKey, folderData);
            }

            return folderData;
        }

        /// <summary>
        /// Returns a tree leading to the current folder
        /// </summary>
        /// <param name="id">the folder Id to start from</param>
        /// <param name="depth">the number of levels to start from. Use -1 to return all descendants. CURRENTLY NOT SUPPORTED</param>
        /// <param name="includeItems">whether or not to include indexed entries in the folder</param>
        /// <returns>the requested folder tree</returns>
        public FavoriteTaxonomyData GetTree(long id, int depth, bool includeItems, PagingInfo pagingInfo)
        {
            // Only CurrentPage and RecordsPerPage from the paging data are in the key, and
            // pagingInfo must not be null. For example, 5, -1, true, page 2 of 10 gives
            // "favoriteTaxonomy:GetTree:5, -1, True, 2, 10".
            string cacheKey = string.Format("favoriteTaxonomy:GetTree:{0}, {1}, {2}, {3}, {4}", id, depth, includeItems, pagingInfo.CurrentPage, pagingInfo.RecordsPerPage);

            FavoriteTaxonomyData folderData = this.CacheManager[cacheKey] as FavoriteTaxonomyData;

            if (folderData == null)
            {
                folderData = this.Service.GetTree(id, depth, includeItems, pagingInfo);
                // A null tree still reads as a miss next time, so it is fetched again.
                CacheItem(cacheKey, folderData);
            }

            return folderData;
        }

        /// <summary>
        /// Returns the folder structure for a given user
        /// </summary>
        /// <param name="userId">the user Id</param>
        /// <returns>the folder structure</returns>
        public FavoriteTaxonomyData GetUserTaxonomy(long userId)
        {
            // userId 7 gives "favoriteTaxonomy:userId:7".
            string cacheKey = GetCacheKeyForUser(userId);

            FavoriteTaxonomyData folderData = this.CacheManager[cacheKey] as FavoriteTaxonomyData;

            if (folderData == null)
            {
                folderData = this.Service.GetUserTaxonomy(userId);
                CacheItem(cacheKey, folderData);
            }

            return folderData;
        }

        #endregion

        #region Helper Methods

        private string GetCacheKey(long favoriteTaxonomyId, bool returnMeta)
        {
            // 5 and true give "favoriteTaxonomy:5:meta:True".
            return this.KeyPrefix + favoriteTaxonomyId + ":meta:" + returnMeta;
        }

        private void CacheList(List<FavoriteTaxonomyData> list, string listKey)
        {
            // Fixes the prefix to KeyPrefix and passes no extra segment keys.
            this.CacheList(list, listKey, this.KeyPrefix, null);
        }

        protected List<FavoriteTaxonomyData> GetCachedList(string listKey)
        {
            return this.GetCachedList<FavoriteTaxonomyData>(listKey);
        }

        private string GetCacheKeyForUser(long userId)
        {
            return this.KeyPrefix + "userId:" + userId;
        }
        #endregion
    }
}
