using System;
using System.Collections.Generic;

using Jallavik.Cms.Common;
using Jallavik.Cms.Community;

namespace Jallavik.Cms.BusinessObjects.Caching.Community
{
    /// <summary>
    /// Caching Methods for the IFriendsTaxonomyManager
    /// </summary>
    public class FriendsTaxonomyCache : CacheService<IFriendsTaxonomyManager>, IFriendsTaxonomyManager
    {
        #region Constructors

        /// <summary>
        /// Creates a new instance without setting a cache expiration.
        /// </summary>
        public FriendsTaxonomyCache() { }

        /// <summary>
        /// Initializes a new instance of the FriendsTaxonomyCache
        /// </summary>
        /// <param name="cacheSeconds">How many seconds until the cached data expires</param>
        public FriendsTaxonomyCache(int cacheSeconds) : base(cacheSeconds) { }

        /// <summary>
        /// Initializes a new instance of the FriendsTaxonomyCache
        /// </summary>
        /// <param name="cacheSeconds">How many seconds until the cached data expires</param>
        /// <param name="expirationType">Type of cache expiration</param>
        public FriendsTaxonomyCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType) { }

        #endregion

        #region IFriendsTaxonomyManager

        /// <summary>
        /// Adds a folder
        /// </summary>
        /// <param name="friendFolderData">the folder to add</param>
        /// <returns>the new folder</returns>
        public FriendTaxonomyData Add(FriendTaxonomyData friendFolderData)
        {
            // Invalidation runs only after the service call returns, so a throwing write leaves
            // the cache as it was.
            FriendTaxonomyData createdItem = this.Service.Add(friendFolderData);
            // The key comes from the object passed in, not from the one the service returned.
            InvalidateCacheSegment(GetCacheKey(friendFolderData.Id));
            return createdItem;
        } 

        /// <summary>
        /// Updates a friendFolderData
        /// </summary>
        /// <param name="friendFolderData">the folder to update</param>
        /// <returns>the updated folder</returns>
        public FriendTaxonomyData Update(FriendTaxonomyData friendFolderData)
        {
            FriendTaxonomyData updatedItem = this.Service.Update(friendFolderData);
            InvalidateCacheSegment(GetCacheKey(friendFolderData.Id));
            return updatedItem;
        }

        /// <summary>
        /// Deletes a folder
        /// </summary>
        /// <param name="id">id of the folder to delete</param>
        public void Delete(long id)
        {
            // The service call runs first; if it throws, nothing is invalidated.
            this.Service.Delete(id);
            InvalidateCacheSegment(GetCacheKey(id));
        }

        /// <summary>
        /// Get a specific folder by Id
        /// </summary>
        /// <param name="id">the id of the folder</param>
        /// <returns>the requested folders</returns>
        public FriendTaxonomyData GetItem(long id)
        {
            string cacheKey = GetCacheKey(id);

            // A miss, or an entry of another type, reads as null and goes to the service.
            FriendTaxonomyData taxonomyData = this[cacheKey] as FriendTaxonomyData;

            if (taxonomyData == null)
            {
                taxonomyData = this.Service.GetItem(id);
                // Tagged with all three segment keys so invalidating any of them covers this
                // entry.
                CacheItem(cacheKey, taxonomyData, CreateSegmentKeys());
            }

            return taxonomyData;
        }

        /// <summary>
        /// Returns a tree leading to the current folder
        /// </summary>
        /// <param name="id">the folder Id to start from</param>
        /// <param name="depth">the number of levels to start from. Use -1 to return all descendants. CURRENTLY NOT SUPPORTED</param>
        /// <param name="includeItems">whether or not to include indexed entries in the folder</param>
        /// <returns>the requested folder tree</returns>
        public FriendTaxonomyData GetTree(long id, int depth, bool includeItems, PagingInfo pagingInfo)
        {
            string cacheKey = GetTreeCacheKey(id, depth, includeItems, pagingInfo);

            FriendTaxonomyData taxonomyData = this[cacheKey] as FriendTaxonomyData;

            if (taxonomyData == null)
            {
                taxonomyData = this.Service.GetTree(id, depth, includeItems, pagingInfo);
                // The tree entry gets the same tags as single items.
                CacheItem(cacheKey, taxonomyData, CreateSegmentKeys());
            }

            return taxonomyData;
        }

        /// <summary>
        /// Returns the folder structure for a given user
        /// </summary>
        /// <param name="userId">the user Id</param>
        /// <returns>the folder structure</returns>
        public FriendTaxonomyData GetUserTaxonomy(long userId)
        {
            string cacheKey = GetUserTaxonomyCacheKey(userId);

            FriendTaxonomyData taxonomyData = this[cacheKey] as FriendTaxonomyData;

            if (taxonomyData == null)
            {
                taxonomyData = this.Service.GetUserTaxonomy(userId);
                CacheItem(cacheKey, taxonomyData, CreateSegmentKeys());
            }

            return taxonomyData;
        }
        #endregion

        #region Fluent cache invalidation helper methods

        /// <summary>
        /// Repeats both FriendsCache segment keys and adds a taxonomy level, so these entries carry
        /// the friend tags as well.
        /// </summary>
        protected override List<string> CreateSegmentKeys()
        {
            return new List<string> { "Segment:Jallavik", "Segment:Jallavik:Friends", "Segment:Jallavik:Friends:Taxonomy" };
        }

        protected override string KeyPrefix
        {
            // There is no trailing colon; the key helpers below add their own.
            get { return "Segment:Jallavik:Friends:Taxonomy"; }
        }

        private string GetTreeCacheKey(long id, int depth, bool includeItems, PagingInfo pagingInfo)
        {
            // A throwaway criteria is built only to reuse its ToCacheKey text for the paging part.
            Criteria<FriendTaxonomyData> criteria = new Criteria<FriendTaxonomyData> {PagingInfo = pagingInfo};
            // 5, 2, true give "Segment:Jallavik:Friends:Taxonomy:id5:depth:2:includeItems:True",
            // followed by the paging text. There is no colon after "id".
            return KeyPrefix  + ":id" + id + ":depth:" + depth + ":includeItems:" + includeItems + criteria.ToCacheKey();
        }

        private string GetUserTaxonomyCacheKey(long userId)
        {
            // userId 7 gives "Segment:Jallavik:Friends:Taxonomy:userId:7".
            return KeyPrefix + ":userId:" + userId;
        }
        #endregion
    }
}
