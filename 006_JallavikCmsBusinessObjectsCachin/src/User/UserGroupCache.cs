#region

using System.Collections.Generic;
using System.Linq;

using Jallavik.Cms.Common;
using Jallavik.Cms.Interfaces.Context;
using static Jallavik.Cms.ObjectFactory;
using Jallavik.Cms.User;

#endregion

namespace Jallavik.Cms.BusinessObjects.Caching.User
{
    /// <summary>
    /// Each group entry depends on the "Segment:Jallavik" and "Segment:Jallavik:UserGroup"
    /// segments. Lists and membership flags also depend on each group's own key, so invalidating
    /// one group's key evicts them.
    /// </summary>
    public class UserGroupCache : CacheService<IUserGroup>, IUserGroup
    {
        #region Constructor

        public UserGroupCache()
        {
        }

        public UserGroupCache(int cacheSeconds) : base(cacheSeconds)
        {
        }

        public UserGroupCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType)
        {
        }

        #endregion

        #region IUserGroup Members

        public UserGroupData Add(UserGroupData userGroup)
        {
            // The segment is cleared before the service call, so cached lists holding this group
            // are dropped even if the write then throws.
            InvalidateCache(userGroup);

            var added = Service.Add(userGroup);
            // Cached lists do not depend on the new group's key, so the UserGroup segment is cleared.
            InvalidateCacheSegment("Segment:Jallavik:UserGroup");
            return added;
        }

        public UserGroupData Update(UserGroupData userGroup)
        {
            InvalidateCache(userGroup);

            return Service.Update(userGroup);
        }

        public void Delete(long id)
        {
            // Clearing the id's segment also evicts every list and membership flag cached with
            // this key as a dependency.
            Service.Delete(id);

            // Removes id from cache
            InvalidateCacheSegment(GetCacheKey(id));
        }

        public UserGroupData GetItem(long id)
        {
            var cacheKey = GetCacheKey(id);
            var item = this[cacheKey] as UserGroupData;

            if (null == item)
            {
                // The segment keys let a broad invalidation of the Jallavik or UserGroup segment
                // evict this item.
                var cacheKeyList = CreateSegmentKeys();
                item = Service.GetItem(id);
                CacheItem(cacheKey, item, cacheKeyList.ToArray());
            }

            return item;
        }

        public List<UserGroupData> GetList(UserGroupCriteria criteria)
        {
            // With forUser false the key is KeyPrefix plus the criteria key, with no ":forUser:"
            // suffix.
            var cacheKeyList = GetCacheKey(criteria, false);
            var groups = GetCachedList<UserGroupData>(cacheKeyList);
            var pagingInfoTotalRecordsCacheKey = GetPagingInfoTotalRecordsCacheKey(criteria);

            if (null == groups)
            {
                groups = Service.GetList(criteria);
                CacheList(cacheKeyList, groups);

                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(pagingInfoTotalRecordsCacheKey, criteria.PagingInfo);
                }
            }
            else
            {
                // NOTE: Since we share totals with the user cache service, total records may be off if we're caching a 
                // small subset of records. 
                var pagingInfo = GetCachedPagingInfo(pagingInfoTotalRecordsCacheKey);

                if ((null != pagingInfo) && (pagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords))
                {
                    criteria.PagingInfo.TotalRecords = pagingInfo.TotalRecords;
                }
            }
            return groups;
        }

        // Override the BaseService implementation to return List of T
        List<UserGroupData> IUserGroup.GetListRef(ref UserGroupCriteria criteria)
        {
            return GetList(criteria);
        }

        public List<UserGroupData> GetListForUser(long groupId, EkEnumeration.GroupOrderBy orderBy)
        {
            var cacheKeyList = GetCacheKey(groupId, orderBy);
            var userGroups = GetCachedList<UserGroupData>(cacheKeyList);

            if (null == userGroups)
            {
                userGroups = Service.GetListForUser(groupId, orderBy);
                CacheList(cacheKeyList, userGroups);
            }

            return userGroups;
        }

        public List<UserGroupData> GetListForUser(long userId, UserGroupCriteria criteria)
        {
            // The userId is part of the key, so users with identical criteria do not share a
            // cached list.
            var cacheKeyList = GetCacheKey(userId, criteria);
            var groups = GetCachedList<UserGroupData>(cacheKeyList);
            // The "user" argument with the user id keeps this total apart from the total GetList
            // and other users store for the same criteria.
            var pagingInfoTotalRecordsCacheKey = GetPagingInfoTotalRecordsCacheKey(criteria, "user" + userId);

            if (null == groups)
            {
                groups = Service.GetListForUser(userId, criteria);
                CacheList(cacheKeyList, groups);

                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(pagingInfoTotalRecordsCacheKey, criteria.PagingInfo);
                }
            }
            else
            {
                var pagingInfo = GetCachedPagingInfo(pagingInfoTotalRecordsCacheKey);

                if ((null != pagingInfo) && (pagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords))
                {
                    criteria.PagingInfo.TotalRecords = pagingInfo.TotalRecords;
                }
            }
            return groups;
        }

        public bool IsUserInGroup(long userId, long groupId)
        {
            var cacheKey = GetCacheKey(userId, groupId);
            // A nullable bool tells a missing entry (null) apart from a cached false.
            var isMember = this[cacheKey] as bool?;

            if (null == isMember)
            {
                var cachekeyList = CreateSegmentKeys();
                // Also depends on the group's key, so invalidating the group, as DeleteUser does,
                // drops this flag.
                cachekeyList.Add(GetCacheKey(groupId));
                isMember = Service.IsUserInGroup(userId, groupId);
                CacheItem(cacheKey, isMember, cachekeyList);
            }
            return isMember.Value;
        }

        public void AddUser(long groupId, long userId)
        {
            Service.AddUser(groupId, userId);
            InvalidateCacheSegment(GetCacheKey(groupId));
            InvalidateCacheSegment(UserCache.GetStaticCacheKey(userId));
        }

        public void DeleteUser(long groupId, long userId)
        {
            // The group is read before the service call because InvalidateCache needs its Id.
            var groupData = GetItem(groupId);

            Service.DeleteUser(groupId, userId);
            InvalidateCache(groupData);
            // The user's own segment is cleared too, so user-side cached data that lists this
            // group is dropped.
            InvalidateCacheSegment(UserCache.GetStaticCacheKey(userId));
        }

        public List<UserData> GetUserList(long groupId, PagingInfo pagingInfo = null)
        {
            // The "userdata" prefix keeps the member list apart from the group item key. Group 5
            // gives "userdataSegment:Jallavik:UserGroup:ObjectId:5".
            if (null != pagingInfo)
            {
                return Service.GetUserList(groupId, pagingInfo);
            }

            var cacheKeyList = "userdata" + GetCacheKey(groupId);
            var users = GetCachedList<UserData>(cacheKeyList);

            if (null == users)
            {
                users = Service.GetUserList(groupId, pagingInfo);
                UserCacheList(cacheKeyList, users, groupId);
            }

            return users;
        }
        #endregion

        #region Helpers

        protected override string KeyPrefix
        {
            get { return "Segment:Jallavik:UserGroup:ObjectId:"; }
        }

        /// <summary>
        /// Returns the cache key for the given group.  
        /// </summary>
        /// <param name="groupId">The ID of the group.</param>
        /// <param name="orderBy">A GroupOrderBy type.</param>
        /// <returns>A string which represents the key for the cache entry.</returns>
        private string GetCacheKey(long groupId, EkEnumeration.GroupOrderBy orderBy)
        {
            // Group 7 gives "Segment:Jallavik:UserGroup:ObjectId:7:orderBy:" followed by the enum
            // member name.
            return KeyPrefix + groupId + ":orderBy:" + orderBy;
        }

        /// <summary>
        /// Returns the cache key for the given criteria.
        /// </summary>
        /// <param name="criteria">A UserGroupCriteria type.</param>
        /// <param name="forUser">True to return only those groups that the user is a member of.</param>
        /// <returns>A string which represents the key for the cache entry.</returns>
        private string GetCacheKey(UserGroupCriteria criteria, bool forUser)
        {
            if (!forUser)
            {
                return KeyPrefix + GetCacheKey(criteria);
            }
            else
            {
                // Only reached when forUser is true, so the suffix here is always ":forUser:True".
                return KeyPrefix + GetCacheKey(criteria) + ":forUser:" + forUser;
            }
        }

        /// <summary>
        /// Returns the cache key for the given user and criteria.
        /// </summary>
        /// <param name="userId">The ID of the user.</param>
        /// <param name="criteria">A UserGroupCriteria type.</param>
        /// <returns>A string which represents the key for the cache entry.</returns>
        private string GetCacheKey(long userId, UserGroupCriteria criteria)
        {
            return KeyPrefix + GetCacheKey(criteria) + ":userId:" + userId;
        }

        protected override string GetCacheKey(long id)
        {
            // Id 42 gives "Segment:Jallavik:UserGroup:ObjectId:42". The same string serves as the
            // item key and as the segment key that invalidation targets.
            return KeyPrefix + id;
        }

        protected override List<string> CreateSegmentKeys()
        {
            return new List<string> { "Segment:Jallavik", "Segment:Jallavik:UserGroup" };
        }

        private List<string> CreateUserSegmentKeys()
        {
            return new List<string>
                       {
                           "Segment:Jallavik",
                           "Segment:Jallavik:User",
                           "Segment:Jallavik:UserGroup"
                       };
        }

        private void CacheList(string listKey, List<UserGroupData> data)
        {
            var allSegmentKeys = CreateSegmentKeys();
            // Each group's key is added as a dependency, so updating or deleting any one group
            // evicts the lists that contain it.
            allSegmentKeys.AddRange(data.Select(groupData => GetCacheKey(groupData.Id)));

            CacheList(data, listKey, KeyPrefix, allSegmentKeys.ToArray());
        }

        private void UserCacheList(string listKey, List<UserData> data, long groupId)
        {
            List<string> allSegmentKeys = CreateUserSegmentKeys();
            string cacheKey = GetCacheKey(groupId);
            // Depends on the group key, so invalidating the group drops its member list.
            allSegmentKeys.Add(cacheKey);

            foreach (Jallavik.Cms.UserData udata in data)
            {
                // There is no separator before the id: user 12 gives "Segment:Jallavik:User12".
                string cacheId = "Segment:Jallavik:User" + udata.Id;
                allSegmentKeys.Add(cacheId);
            }

            CacheList(data, listKey, KeyPrefix, allSegmentKeys.ToArray());
        }

        private void InvalidateCache(UserGroupData data)
        {
            var keyPair = GetCacheKey(data.Id);
            InvalidateCacheSegment(keyPair);
        }
        #endregion
    }
}
