using System;
using System.Collections.Generic;
using System.Linq;

using Jallavik.Cms.Common;
using Jallavik.Cms.Community;

namespace Jallavik.Cms.BusinessObjects.Caching.Community
{
    /// <summary>
    /// Caching wrapper over IFriendsManager. Cached entries are tagged with the segment keys from
    /// CreateSegmentKeys, so InvalidateCacheSegment can drop them as a group.
    /// </summary>
    public class FriendsCache : CacheService<IFriendsManager>, IFriendsManager
    {
        #region Constructor

        /// <summary>
        /// Creates a new instance without setting a cache expiration.
        /// </summary>
        public FriendsCache() { }

        /// <summary>
        /// Initializes a new instance of the FriendsCache
        /// </summary>
        /// <param name="cacheSeconds">How many seconds until the cached data expires</param>
        public FriendsCache(int cacheSeconds) : base(cacheSeconds) { }

        /// <summary>
        /// Initializes a new instance of the FriendsCache
        /// </summary>
        /// <param name="cacheSeconds">How many seconds until the cached data expires</param>
        /// <param name="expirationType">Type of cache expiration</param>
        public FriendsCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType) { }

        #endregion

        #region IFriendsManager

        /// <summary>
        /// Adds a friend to the current users friends list
        /// </summary>
        /// <param name="friendsData">the friend to add</param>
        /// <returns>the friendsData passed in</returns>
        public FriendsData Add(FriendsData friendsData)
        {
            // Clears this friend's entry for the current request user, then the user's static
            // entry in UserCache. Both happen before the service call.
            this.InvalidateCacheSegment(GetUserCacheKey(friendsData.Id, 0));
            this.InvalidateCacheSegment(User.UserCache.GetStaticCacheKey(RequestInformation.UserId));
            return this.Service.Add(friendsData);
        }

        /// <summary>
        /// Updates a friend to the current users friends list
        /// </summary>
        /// <param name="friendsData">the friend to update</param>
        /// <returns>the friendsData passed in</returns>
        public FriendsData Update(FriendsData friendsData)
        {
            this.InvalidateCacheSegment(GetUserCacheKey(friendsData.Id, 0));
            this.InvalidateCacheSegment(User.UserCache.GetStaticCacheKey(RequestInformation.UserId));
            return this.Service.Update(friendsData);
        }

        /// <summary>
        /// Delete a friend
        /// </summary>
        /// <param name="friendId">id of the friend to be deleted</param>
        public void Delete(long friendId)
        {
            // Here the service call runs first. If it throws, neither entry is cleared.
            this.Service.Delete(friendId);
            this.InvalidateCacheSegment(GetUserCacheKey(friendId, 0));
            this.InvalidateCacheSegment(User.UserCache.GetStaticCacheKey(RequestInformation.UserId));
        }

        /// <summary>
        /// Delete a friend
        /// </summary>
        /// <param name="friendId">id of the friend to be deleted</param>
        /// <param name="userId">id of the user to delete a friend from</param>
        public void Delete(long friendId, long userId)
        {
            this.Service.Delete(friendId, userId);
            // The friend key uses the userId given, falling back to the request user for 0. The
            // UserCache entry uses the userId given.
            this.InvalidateCacheSegment(GetUserCacheKey(friendId, userId));
            this.InvalidateCacheSegment(User.UserCache.GetStaticCacheKey(userId));
        }

        /// <summary>
        /// Returns an item from the friends list
        /// </summary>
        /// <param name="friendId">the id of the friend</param>
        /// <returns>the requested friend</returns>
        public FriendsData GetItem(long friendId)
        {
            // No userId is given, so the key belongs to the current request user.
            string cacheKey = GetUserCacheKey(friendId);

            FriendsData data = this[cacheKey] as FriendsData;

            if (data == null)
            {
                data = this.Service.GetItem(friendId);
                // Tagged with the segment keys so segment invalidation also drops this entry.
                CacheItem(cacheKey, data, CreateSegmentKeys());
            }

            return data;
        }

        /// <summary>
        /// Returns an item from the friends list. Does not require current UserId. Use with caution.
        /// </summary>
        /// <param name="friendId">the id of the friend</param>
        /// <param name="userId">the id of the user to get a friend from</param>
        /// <returns>the requested friend</returns>
        public FriendsData GetItem(long friendId, long userId)
        {
            // A userId of 0 falls back to the current request user.
            string cacheKey = GetUserCacheKey(friendId, userId);

            FriendsData data = this[cacheKey] as FriendsData;

            if (data == null)
            {
                data = this.Service.GetItem(friendId, userId);
                CacheItem(cacheKey, data, CreateSegmentKeys());
            }

            return data;
        }

        /// <summary>
        /// Returns a list of friends
        /// </summary>
        /// <param name="criteria">Criteria to perform the search on</param>
        /// <returns>A list of FriendsData</returns>
        public List<FriendsData> GetList(FriendsCriteria criteria)
        {
            string cacheKey = GetCacheKey(criteria);

            List<FriendsData> list = GetCachedList<FriendsData>(cacheKey);

            string pagingInfocacheKey = this.GetPagingInfoTotalRecordsCacheKey(criteria);

            if (list == null)
            {
                list = this.Service.GetList(criteria);
                // The cast selects the overload that stores each friend under its own key.
                CacheList(cacheKey, (IEnumerable<FriendsData>)list);

                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    // A zero total is not stored; on a later hit the caller's own total stays.
                    CacheItem(pagingInfocacheKey, criteria.PagingInfo);
                }
            }
            else
            {
                PagingInfo cachedPagingInfo = this.GetCachedPagingInfo(pagingInfocacheKey);

                // On a hit, the caller's total is only raised to the stored value, never lowered.
                if (cachedPagingInfo != null && (cachedPagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords))
                {
                    criteria.PagingInfo.TotalRecords = cachedPagingInfo.TotalRecords;
                }
            }

            return list;
        }

        List<FriendsData> IFriendsManager.GetListRef(ref FriendsCriteria criteria)
        {
            // The ref is not reassigned; only criteria.PagingInfo may change.
            return GetList(criteria);
        }

        /// <summary>
        /// Send an invitation to a friend to add yourself to their friends list
        /// </summary>
        /// <param name="friendId">the id of the friend to add you to their friends list</param>
        /// <param name="subject">the subject of the invitation request</param>
        /// <param name="message">the message of the invitation request</param>
        public void Invite(long friendId, string subject, string message)
        {
            // Invites, accepts, declines and IsFriend pass straight to the service; no cache entry
            // is touched here.
            this.Service.Invite(friendId, subject, message);
        }

        public void Invite(Common.InvitationSendRequestData invitationSendRequestData)
        {
            this.Service.Invite(invitationSendRequestData);
        }

        /// <summary>
        /// Accept a pending invitation
        /// </summary>
        /// <param name="pendingFriendData"></param>
        public void AcceptInvite(PendingFriendsData pendingFriendData)
        {
            this.Service.AcceptInvite(pendingFriendData);
        }

        /// <summary>
        /// Decline a pending invitation
        /// </summary>
        /// <param name="pendingFriendData"></param>
        public void DeclineInvite(PendingFriendsData pendingFriendData)
        {
            this.Service.DeclineInvite(pendingFriendData);
        }

        /// <summary>
        /// Check if a user is a user's friend
        /// </summary>
        /// <param name="friendId">id of the user to check</param>
        /// <returns>return true if the user to check is a friend</returns>
        public bool IsFriend(long friendId)
        {
            return this.Service.IsFriend(friendId);
        }

        /// <summary>
        /// Get the users that are waiting for a respone from a user's invite
        /// </summary>
        /// <param name="userId">user id to list</param>
        /// <returns>A list of pending invitations for the user.</returns>
        public List<PendingFriendsData> GetPendingList(long userId)
        {
            // Pending and invited lists use separate keys per user, so one never hides the other.
            string cacheKey = GetPendingCacheKey(userId);

            List<PendingFriendsData> list = GetCachedList<PendingFriendsData>(cacheKey);

            if (list == null)
            {
                list = this.Service.GetPendingList(userId);
                CacheList(cacheKey, list);
            }

            return list;
        }

        /// <summary>
        /// Get the users that are waiting for a response from a user's invited
        /// </summary>
        /// <param name="userId">user id to list</param>
        /// <returns>A list of pending non-accepted invitations from the user.</returns>
        public List<PendingFriendsData> GetInvitedList(long userId)
        {
            string cacheKey = GetInvitedCacheKey(userId);

            List<PendingFriendsData> list = GetCachedList<PendingFriendsData>(cacheKey);

            if (list == null)
            {
                list = this.Service.GetInvitedList(userId);
                CacheList(cacheKey, list);
            }

            return list;
        }

        #endregion

        #region Cache methods

        /// <summary>
        /// Caches a list of PendingFriendsData
        /// </summary>
        /// <param name="list">the PendingFriendsData list to cache</param>
        /// <param name="listKey">the cache key of the list</param>
        private void CacheList(string listKey, List<PendingFriendsData> list)
        {
            // The full-set keys are the segment keys plus one base key per listed id. A null list
            // throws at Select.
            List<string> fullSetKeys = CreateSegmentKeys();
            fullSetKeys.AddRange(list.Select(userData => GetCacheKey(userData.Id)));
            base.CacheList(list, listKey, KeyPrefix, fullSetKeys.ToArray());
        }

        /// <summary>
        /// Caches a list of FriendsData
        /// </summary>
        /// <param name="list">the FriendsData list to cache</param>
        /// <param name="listKey">the cache key of the list</param>
        private void CacheList(string listKey, IEnumerable<FriendsData> list)
        {
            CacheListDescriptor<FriendsData> cacheDescriptor = new CacheListDescriptor<FriendsData>();
            List<string> allRecordsCacheKeys = CreateSegmentKeys();
            // Each friend is stored under its own key, so GetItem with the same pair can hit
            // without refetching.
            foreach (FriendsData friendData in list)
            {
                string key = GetUserCacheKey(friendData.FriendUserId, friendData.UserId);

                // If a friend/user pair repeats, only the first friend is kept, so each key goes
                // into Items once.
                bool keyExists = allRecordsCacheKeys.Exists(x => x == key);
                if (!keyExists)
                {
                    allRecordsCacheKeys.Add(key);
                    cacheDescriptor.Items.Add(key, friendData);
                }
            }

            cacheDescriptor.ListKey = listKey;
            // This is a fresh list, so the required keys are only the segments, without the item
            // keys added above.
            cacheDescriptor.RequiredSegmentKeys = CreateSegmentKeys().ToArray();
            cacheDescriptor.FullSetCacheSegmentKeys = allRecordsCacheKeys.ToArray();

            base.CacheList(cacheDescriptor);
        }

        #region Fluent cache invalidation helper methods

        /// <summary>
        /// Two levels of segment keys. FriendsTaxonomyCache repeats both and adds a third.
        /// </summary>
        protected override List<string> CreateSegmentKeys()
        {
            return new List<string> { "Segment:Jallavik", "Segment:Jallavik:Friends" };
        }

        protected override string KeyPrefix
        {
            // There is no trailing separator, so GetUserCacheKey(15, 7) gives
            // "Segment:Jallavik:Friends15:user:7".
            get { return "Segment:Jallavik:Friends"; }
        }

        private string GetPendingCacheKey(long userId)
        {
            return KeyPrefix + ":pending:user:" + userId;
        }

        private string GetInvitedCacheKey(long userId)
        {
            return KeyPrefix + ":invited:user:" + userId;
        }

        private string GetUserCacheKey(long friendId, long userId = 0)
        {
            // A userId of 0 means the current request user, so a real user 0 cannot be addressed
            // here.
            if (userId == 0) userId = RequestInformation.UserId;
            return KeyPrefix + friendId + ":user:" + userId;
        }
        #endregion

        #endregion
    }
}
