namespace Jallavik.Cms.BusinessObjects.Caching.Settings
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Settings;

    /// <summary>
    /// Caches a permission.
    /// </summary>
    public class PermissionCache : CacheService<IPermissionManager>, IPermissionManager, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the PermissionCache class.
        /// </summary>
        public PermissionCache()
            : base()
        {
        }

        /// <summary>
        /// Initializes a new instance of the PermissionCache class.
        /// </summary>
        /// <param name="cacheSeconds">The cache seconds.</param>
        public PermissionCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        /// <summary>
        /// Initializes a new instance of the PermissionCache class.
        /// </summary>
        /// <param name="cacheSeconds">The cache seconds.</param>
        /// <param name="expirationType">The expiration type.</param>
        public PermissionCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        {
        }

        /// <summary>
        /// Gets the cache key prefix.
        /// </summary>
        protected override string KeyPrefix
        {
            get
            {
                // Permission keys use this prefix without the "Segment:Jallavik" root.
                return "permission:";
            }
        }

        #region IPermissionManager Members

        /// <summary>
        /// Add a new permission.
        /// </summary>
        /// <param name="permissionData">The permission to add.</param>
        /// <returns>The permission that was added.</returns>
        public UserPermissionData Add(UserPermissionData permissionData)
        {
            return this.Service.Add(permissionData);
        }

        /// <summary>
        /// Updates an existing permission.
        /// </summary>
        /// <param name="permissionData">The permission to update.</param>
        /// <returns>The permission that was updated.</returns>
        public UserPermissionData Update(UserPermissionData permissionData)
        {
            return this.Service.Update(permissionData);
        }

        /// <summary>
        /// Delete the permission.
        /// </summary>
        /// <param name="id">The permission id to delete.</param>
        public void Delete(long id)
        {
            this.Service.Delete(id);
        }

        /// <summary>
        /// Gets an existing permission.
        /// </summary>
        /// <param name="id">ID of the permission to be retrieved</param>
        /// <returns>The permission with the given ID</returns>
        public UserPermissionData GetItem(long id)
        {
            // Permission entries are cached with no segment keys, unlike the wireframe and rating
            // caches.
            string key = this.GetCacheKey(id);
            UserPermissionData cachedItem = this[key] as UserPermissionData;

            if (cachedItem == null)
            {
                cachedItem = this.Service.GetItem(id);
                this.CacheItem(key, cachedItem);
            }

            return cachedItem;
        }

        /// <summary>
        /// Gets a collection of permissions.
        /// </summary>
        /// <param name="criteria">Used to get the permission.</param>
        /// <returns>Returns a collection of permissions</returns>
        public List<UserPermissionData> GetList(PermissionCriteria criteria)
        {
            // The key comes from the criteria, so each distinct criteria gets its own cached list.
            string key = this.GetCacheKey(criteria);
            List<UserPermissionData> cachedList = this.GetCachedList<UserPermissionData>(key);
            // The total record count is kept under its own key because the service reports it
            // through criteria.PagingInfo, not in the list.
            string pagingInfoKey = this.GetPagingInfoTotalRecordsCacheKey(criteria);

            if (cachedList == null)
            {
                cachedList = this.Service.GetList(criteria);
                // The list is cached under this class's prefix with no extra dependency keys.
                this.CacheList(cachedList, key, this.KeyPrefix, null);
                // The count is stored only when the service reported more than zero records. A
                // zero total is never cached.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    this.CacheItem(pagingInfoKey, criteria.PagingInfo);
                }
            }
            else
            {
                PagingInfo cachedPagingInfo = this.GetCachedPagingInfo(pagingInfoKey);
                // On a cache hit the service does not run, so the caller's PagingInfo has no total
                // yet. The cached total is copied in only if it is larger. For example, a caller's
                // 0 and a cached 120 become 120; the total is never lowered.
                if (cachedPagingInfo != null && cachedPagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = cachedPagingInfo.TotalRecords;
                }
            }

            return cachedList;
        }

        /// <summary>
        /// Fetch a paged list of items.
        /// </summary>
        /// <param name="criteria">Use to define parameters of search.</param>
        /// <returns>A paged list of items.</returns>
        List<UserPermissionData> IPermissionManager.GetListRef(ref PermissionCriteria criteria)
        {
            // The ref is never reassigned. Paging totals reach the caller through the PagingInfo
            // object on the criteria.
            return this.GetList(criteria);
        }

        /// <summary>
        /// Delete permissions for user.
        /// </summary>
        /// <param name="type">Type of permission.</param>
        /// <param name="userId">User ID.</param>
        /// <param name="objectId">ID of the object.</param>
        public void DeletePermissionsForUser(ItemType type, long userId, long objectId)
        {
            this.Service.DeletePermissionsForUser(type, userId, objectId);
        }

        /// <summary>
        /// Delete permissions for group.
        /// </summary>
        /// <param name="type">Type of permission.</param>
        /// <param name="groupId">Group ID.</param>
        /// <param name="objectId">ID of the object.</param>
        public void DeletePermissionForGroup(ItemType type, long groupId, long objectId)
        {
            this.Service.DeletePermissionForGroup(type, groupId, objectId);
        }

        /// <summary>
        /// Retrieves a user's permissions for a specified content
        /// </summary>
        /// <param name="userid">User Id to check permissions for</param>
        /// <param name="contentid">Content Id</param>
        /// <param name="languageId">Allows caller to specify the language to filter multilingual assets by.</param>
        /// <returns>The permission</returns>
        public UserPermissionData GetUserPermissionForContent(long userid, long contentid, int languageId)
        {
            // The key pairs the user id with the content id and the language id.
            string key = this.GetCacheKey(userid, contentid) + ":content:" + languageId;
            UserPermissionData cachedItem = this[key] as UserPermissionData;

            if (cachedItem == null)
            {
                cachedItem = this.Service.GetUserPermissionForContent(userid, contentid, languageId);
                this.CacheItem(key, cachedItem);
            }

            return cachedItem;
        }

        /// <summary>
        /// Retrieves a user's permissions for a specified folder
        /// </summary>
        /// <param name="userid">User Id to check permissions for</param>
        /// <param name="folderid">Folder Id</param>
        /// <param name="languageId">Allows caller to specify the language to filter multilingual assets by.</param>
        /// <returns>Permissions</returns>
        public UserPermissionData GetUserPermissionForFolder(long userid, long folderid, int languageId)
        {
            string key = this.GetCacheKey(userid, folderid) + ":folder:" + languageId;
            UserPermissionData cachedItem = this[key] as UserPermissionData;

            if (cachedItem == null)
            {
                cachedItem = this.Service.GetUserPermissionForFolder(userid, folderid, languageId);
                this.CacheItem(key, cachedItem);
            }

            return cachedItem;
        }

        /// <summary>
        /// Retrieves the current user's permissions for a specified content
        /// </summary>
        /// <param name="contentid">Content Id</param>
        /// <param name="languageId">Allows caller to specify the language to filter multilingual assets by.</param>
        /// <returns>Permissions</returns>
        public UserPermissionData GetUserPermissionForContent(long contentid, int languageId)
        {
            // This overload uses the current request's user id, so it shares cache entries with
            // the explicit-user overload for the same user and id.
            string key = this.GetCacheKey(RequestInformation.UserId, contentid) + ":content:" + languageId;
            UserPermissionData cachedItem = this[key] as UserPermissionData;

            if (cachedItem == null)
            {
                cachedItem = this.Service.GetUserPermissionForContent(contentid, languageId);
                this.CacheItem(key, cachedItem);
            }

            return cachedItem;
        }

        /// <summary>
        /// Retrieves the current user's permissions for a specified folder
        /// </summary>
        /// <param name="folderid">Folder Id</param>
        /// <param name="languageId">Allows caller to specify the language to filter multilingual assets by.</param>
        /// <returns>Permissions</returns>
        public UserPermissionData GetUserPermissionForFolder(long folderid, int languageId)
        {
            // This overload builds its key from the current request's user id, like the content
            // overload.
            string key = this.GetCacheKey(RequestInformation.UserId, folderid) + ":folder:" + languageId;
            UserPermissionData cachedItem = this[key] as UserPermissionData;

            if (cachedItem == null)
            {
                cachedItem = this.Service.GetUserPermissionForFolder(folderid, languageId);
                this.CacheItem(key, cachedItem);
            }

            return cachedItem;
        }

        /// <summary>
        /// Check whether the user is allowed to perform the action on the item.
        /// </summary>
        /// <param name="request">The request data to check.</param>
        /// <returns>True when user allowed; otherwise false.</returns>
        public bool IsAllowed(PermissionRequest request)
        {
            // Permission checks are not cached; every call asks the service.
            return this.Service.IsAllowed(request);
        }

        /// <summary>
        /// Determines if the logged in user is an administrator
        /// </summary>
        /// <returns>True of false</returns>
        public bool IsLoggedInUserAdmin()
        {
            // The admin check is not cached and goes to the service on every call.
            return this.Service.IsLoggedInUserAdmin();
        }
        #endregion
    }
}
