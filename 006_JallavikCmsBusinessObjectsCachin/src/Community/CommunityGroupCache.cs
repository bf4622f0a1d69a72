/*
 * Caches community group reads in front of an ICommunityGroupManager held as Service. GetItem,
 * both GetList overloads and an unpaged GetUserList look in the cache first; on a miss they call
 * Service and store the result, but a hidden group keeps an item or a whole group list out of the
 * cache. List reads also cache the criteria's PagingInfo under its own key and, on a hit, can
 * raise the caller's TotalRecords from it. Writes, membership actions and the id lookups go
 * straight to Service, and nothing is cached or removed for them.
 */
namespace Jallavik.Cms.BusinessObjects.Caching.Community
{
	using System.Collections.Generic;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Community;

    /// <summary>
    /// This class handles and manages cache data related to CommunityGroup.
	/// 
	/// This class is left unsealed to accomodate CommunityGroupCache partner class
    /// </summary>
    public class CommunityGroupCache : CacheService<ICommunityGroupManager>, ICommunityGroupManager
    {
		#region Constructors

		public CommunityGroupCache()
		{
		}

		public CommunityGroupCache(int cacheSeconds)
			: base(cacheSeconds)
		{
		}

		public CommunityGroupCache(int cacheSeconds, int expirationType)
			: base(cacheSeconds, expirationType)
		{
		}
		#endregion

        #region Properties

        /// <summary>
        /// This prefix is also passed to the base CacheList calls below, so group lists and member
        /// lists are stored with the same prefix.
        /// </summary>
        protected override string KeyPrefix
        {
            get
            {
                return "communitygroup:";
            }
        }

        #endregion

        #region Add/Update/Delete

        /// <summary>
        /// Adds the given item to the data store. 		
        /// </summary>
        /// <param name="communityGroupData">Object that should be added to the data store or update existing data.</param>
        /// <returns>Adds a new item to the data store.</returns>
        public CommunityGroupData Add(CommunityGroupData communityGroupData)
        {
            // Writes pass straight through and remove nothing from the cache, so an earlier cached
            // GetItem or GetList result for the group is still what the reads below return.
            return this.Service.Add(communityGroupData);
        }

        /// <summary>
        /// Updates the given item in the data store.
        /// </summary>
        /// <param name="communityGroupData">Object that should be update in the data store.</param>
        /// <returns>Updates an item in the data store.</returns>
		public CommunityGroupData Update(CommunityGroupData communityGroupData)
        {
            return this.Service.Update(communityGroupData);
        }

        public void Delete(long id)
        {
            this.Service.Delete(id);
        }

        #endregion

        #region Getters

		/// <summary>
		/// A null or hidden group is returned but not cached, so each later call for it reaches
		/// Service again.
		/// </summary>
		public CommunityGroupData GetItem(long id)
        {
            var key = this.GetCacheKey(id);

            // fetch from cache
			var item = this[key] as CommunityGroupData;

            // if no item found in the cache, fetch from web service and cache the result
            if (item is null)
            {
                item = this.Service.GetItem(id);

                if (item != null && !item.Hidden)
                {
                    this.CacheItem(key, item);
                }
            }

            return item;
        }

		/// <summary>
		/// On a miss, the list goes through the private CacheList, and PagingInfo is cached only
		/// when TotalRecords is positive. On a hit, a cached total of 40 replaces a caller's 0 but
		/// never lowers a larger value.
		/// </summary>
		public List<CommunityGroupData> GetList(CommunityGroupCriteria criteria)
        {
            var cacheKey = this.GetCacheKey(criteria);

            // fetch from cache
			var list = this.GetCachedList<CommunityGroupData>(cacheKey);

            var totalRecordsCacheKey = this.GetPagingInfoTotalRecordsCacheKey(criteria);

            // if no items found in the cache, fetch from web service and cache the result
            if (list is null)
            {
                list = this.Service.GetList(criteria);

                // cache items
                this.CacheList(list, cacheKey);

                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    this.CacheItem(totalRecordsCacheKey, criteria.PagingInfo);
                }
            }
            else
            {
                var cachedPagingInfo = this.GetCachedPagingInfo(totalRecordsCacheKey);

                if (!(cachedPagingInfo is null) && cachedPagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = cachedPagingInfo.TotalRecords;
                }
            }

            return list;
        }

        /// <summary>
        /// The extra filterType argument goes to both key builders, setting these keys apart from
        /// those of the CommunityGroupCriteria overload.
        /// </summary>
        public List<CommunityGroupData> GetList(UserToCommunityGroupCriteria criteria)
        {
            var filterType = "user";
            var cacheKey = this.GetCacheKey(criteria, filterType);

            var list = this.GetCachedList<CommunityGroupData>(cacheKey);
            var totalRecordsCacheKey = this.GetPagingInfoTotalRecordsCacheKey(criteria, filterType);
            if (list is null)
            {
                list = this.Service.GetList(criteria);
                this.CacheList(list, cacheKey);

                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    this.CacheItem(totalRecordsCacheKey, criteria.PagingInfo);
                }
            }
            else
            {
                var cachedPagingInfo = this.GetCachedPagingInfo(totalRecordsCacheKey);

                if (!(cachedPagingInfo is null) && cachedPagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = cachedPagingInfo.TotalRecords;
                }
            }

            return list;
        }

        /// <summary>
        /// Neither ref overload reassigns its parameter; the caller sees only the TotalRecords
        /// change that GetList makes on the shared PagingInfo.
        /// </summary>
        List<CommunityGroupData> ICommunityGroupManager.GetListRef(ref UserToCommunityGroupCriteria criteria)
        {
            return this.GetList(criteria);
        }

        List<CommunityGroupData> ICommunityGroupManager.GetListRef(ref CommunityGroupCriteria criteria)
        {
            return this.GetList(criteria);
        }

        public List<DirectoryUserData> GetUserList(long communityGroupId, PagingInfo pagingInfo = null)
		{
            // A paged request is not cached, as the key below does not hold the page.
            if (pagingInfo != null)
            {
                return this.Service.GetUserList(communityGroupId, pagingInfo);
            }

            // The directoryuserdata prefix keeps this list's key apart from the group's own item
            // key for the same id.
            var key = "directoryuserdata:" + this.GetCacheKey(communityGroupId);

            // fetch from cache
            var list = this.GetCachedList<DirectoryUserData>(key);

            // if no items found in the cache, fetch from web service and cache the result
            if (list is null)
            {
                // pagingInfo is always null at this point, since paged calls have already returned
                // above.
                list = this.Service.GetUserList(communityGroupId, pagingInfo);

                // Member lists go to the base CacheList directly, with no hidden-item check.
                this.CacheList<DirectoryUserData>(list, key, this.KeyPrefix);
            }

            return list;
		}

        /// <summary>
        /// Membership checks and the id lookups below are not cached, so each call reaches Service.
        /// </summary>
        public bool IsUserInGroup(long userId, long communityGroupId)
        {
            return this.Service.IsUserInGroup(userId, communityGroupId);
        }
                
        public long GetBlogId(long communityGroupId)
        {
            return this.Service.GetBlogId(communityGroupId);
        }

        public long GetFolderId(long communityGroupId)
        {
            return this.Service.GetFolderId(communityGroupId);
        }

        public long GetCalendarId(long communityGroupId)
        {
            return this.Service.GetCalendarId(communityGroupId);
        }

        public long GetDiscussionBoardId(long communityGroupId)
        {
            return this.Service.GetDiscussionBoardId(communityGroupId);
        }

        public long GetTaxonomyId(long communityGroupId)
        {
            return this.Service.GetTaxonomyId(communityGroupId);
        }

        /// <summary>
        /// Membership changes remove nothing from the cache, including any unpaged user list that
        /// GetUserList stored for this group.
        /// </summary>
        public void AddUser(long communityGroupId, long userId)
        {
            this.Service.AddUser(communityGroupId, userId);
        }

        public void RemoveUser(long communityGroupId, long userId)
        {
            this.Service.RemoveUser(communityGroupId, userId);
        }

        public Jallavik.Cms.Common.EkEnumeration.GroupMemberStatus GetMemberStatus(long communityGroupId, long userId)
        {
            return this.Service.GetMemberStatus(communityGroupId, userId);
        }

        public long Invite(long communityGroupId, long userId)
        {
            return this.Service.Invite(communityGroupId, userId);
        }

        public long Invite(long communityGroupId, string email)
        {
            return this.Service.Invite(communityGroupId, email);
        }

        public void RequestJoin(long communityGroupId, long userId)
        {
            this.Service.RequestJoin(communityGroupId, userId);
        }

        public void AcceptInvite(long communityGroupId, long userId)
        {
            this.Service.AcceptInvite(communityGroupId, userId);
        }

        public void DeclineInvite(long communityGroupId, long userId)
        {
            this.Service.DeclineInvite(communityGroupId, userId);
        }

        public List<UserData> GetAdminList(long communityGroupId)
        {
            return this.Service.GetAdminList(communityGroupId);
        }

        public void ApproveJoin(long communityGroupId, long userId)
        {
            this.Service.ApproveJoin(communityGroupId, userId);
        }

        public void DeclineJoin(long communityGroupId, long userId)
        {
            this.Service.DeclineJoin(communityGroupId, userId);
        }
		#endregion

        #region Utilities

        /// <summary>
        /// A hidden group anywhere in the list stops the scan and leaves the whole list uncached,
        /// though GetList still returns it. An empty list has no hidden group, so it is cached.
        /// </summary>
        private void CacheList(List<CommunityGroupData> list, string listKey)
        {
            var containsPrivateItem = false;
            foreach (var communityGroupData in list)
            {
                if (communityGroupData.Hidden)
                {
                    containsPrivateItem = true;
                    break;
                }
            }

            if (containsPrivateItem)
            {
                return;
            }

            this.CacheList(list, listKey, this.KeyPrefix);
        }
        #endregion
    }
}
