using System.Collections.Generic;
using Jallavik.Cms.Settings;
using static Jallavik.Cms.ObjectFactory;

namespace Jallavik.Cms.BusinessObjects.Caching.Settings
{
    /// <summary>
    /// Implements the ITaskManager which will act as an extra layer of caching between
    /// a service interface and the storage layer.
    /// </summary>
    public class TaskCache : CacheService<ITaskManager>, ITaskManager
    {
        #region Constructors

        #region TaskCache()

        /// <summary>
        /// Constructor for the CacheService
        /// </summary>
        public TaskCache() { }

        #endregion

        #region TaskCache(cacheSeconds)

        /// <summary>
        /// Constructor for the CacheService
        /// </summary>
        /// <param name="cacheSeconds">the cache life</param>
        public TaskCache(int cacheSeconds) : base(cacheSeconds) { }

        #endregion

        #region TaskCache(cacheSeconds, expirationType)

        /// <summary>
        /// Constructor for the CacheService
        /// </summary>
        /// <param name="cacheSeconds">cacheSeconds the cache life</param>
        /// <param name="expirationType">expirationType the type of cache expiration</param>
        public TaskCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType) { }

        #endregion

        #endregion

        #region ITaskManager Members

        #region Add

        /// <summary>
        /// Add a Task
        /// </summary>
        /// <param name="taskData"></param>
        /// <returns></returns>
        public TaskData Add(TaskData taskData)
        {
            // Add, Update and Delete go straight to the service and clear no cached key.
            return Service.Add(taskData);
        }

        #endregion

        #region Update

        /// <summary>
        /// Update an existing Task
        /// </summary>
        /// <param name="taskData"></param>
        /// <returns></returns>
        public TaskData Update(TaskData taskData)
        {
            return Service.Update(taskData);
        }

        #endregion

        #region Delete

        /// <summary>
        /// Delete an existing Task
        /// </summary>
        /// <param name="id"></param>
        public void Delete(long id)
        {
            Service.Delete(id);
        }

        #endregion

        #region GetItem

        /// <summary>
        /// Fetch a Task by its ID, return null if not found
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public TaskData GetItem(long id)
        {
            string key = GetCacheKey(id);
            TaskData data = this[key] as TaskData;

            if (data == null)
            {
                // A null result gives another service call on the next lookup of this id.
                data = Service.GetItem(id);
                this.CacheItem(key, data);
            }
            return data;
        }

        #endregion

        #region GetList

        /// <summary>
        /// Fetch the list of Tasks matching criteria, an empty list or null if not found
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<TaskData> GetList(TaskCriteria criteria)
        {
            // The list entry is keyed by the full criteria. The record total has its own key,
            // because a hit skips the service that sets it.
            string key = GetCacheKey(criteria);
            var cachedList = this.GetCachedList<TaskData>(key);
            // Computed before the service call, so the service's changes to criteria cannot shift
            // this key.
            string recordCountKey = GetPagingInfoTotalRecordsCacheKey(criteria);

            if (cachedList == null)
            {
                cachedList = Service.GetList(criteria);
                this.CacheList(cachedList, key, KeyPrefix);

                // Only positive totals are stored. A zero total caches nothing, and later hits
                // keep the caller's own value.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(recordCountKey, criteria.PagingInfo);
                }
            }
            else
            {
                PagingInfo info = GetCachedPagingInfo(recordCountKey);

                // Raises the caller's total only. Example: cached 120, caller 0 gives 120; caller
                // 130 is kept.
                if (info != null
                    && info.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = info.TotalRecords;
                }
            }

            return cachedList;
        }

        /// <summary>
        /// Fetch the list of Tasks matching criteria, an empty list or null if not found; thus updating criteria value with latest records totals
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        List<TaskData> ITaskManager.GetListRef(ref TaskCriteria criteria)
        {
            // criteria is not reassigned. The updated total travels back through its PagingInfo,
            // not through the ref.
            return GetList(criteria);
        }

        #endregion

        #endregion

        #region Properties

        #region KeyPrefix

        /// <summary>
        /// Prefix for the key in the CMSCache
        /// </summary>
        protected override string KeyPrefix
        {
            get { return "task:"; }
        }

        #endregion

        #endregion

    }

    /// <summary>
    /// Implements the ITaskCategoryManager which will act as an extra layer of caching between
    /// a service interface and the storage layer.
    /// </summary>
    public class TaskCategoryCache : CacheService<ITaskCategoryManager>, ITaskCategoryManager
    {
        #region Constructors

        #region TaskCategoryCache()

        /// <summary>
        /// Constructor for the CacheService
        /// </summary>
        public TaskCategoryCache() { }

        #endregion

        #region TaskCategoryCache(cacheSeconds)

        /// <summary>
        /// Constructor for the CacheService
        /// </summary>
        /// <param name="cacheSeconds">the cache life</param>
        public TaskCategoryCache(int cacheSeconds) : base(cacheSeconds) { }

        #endregion

        #region TaskCategoryCache(cacheSeconds, expirationType)

        /// <summary>
        /// Constructor for the CacheService
        /// </summary>
        /// <param name="cacheSeconds">cacheSeconds the cache life</param>
        /// <param name="expirationType">expirationType the type of cache expiration</param>
        public TaskCategoryCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType) { }

        #endregion

        #endregion

        #region Properties

        #region KeyPrefix

        /// <summary>
        /// Prefix for the key in the CMSCache
        /// </summary>
        protected override string KeyPrefix
        {
            get { return "taskCategory:"; }
        }

        #endregion

        #endregion

        #region ITaskCategoryManager Members

        #region Add

        /// <summary>
        /// Add a TaskCategory
        /// </summary>
        /// <param name="taskData"></param>
        /// <returns></returns>
        public TaskCategoryData Add(TaskCategoryData taskData)
        {
            // Pass-through methods; no cache key is touched on Add, Update or Delete.
            return Service.Add(taskData);
        }

        #endregion

        #region Update

        /// <summary>
        /// Update an existing TaskCategory
        /// </summary>
        /// <param name="taskData"></param>
        /// <returns></returns>
        public TaskCategoryData Update(TaskCategoryData taskData)
        {
            return Service.Update(taskData);
        }

        #endregion

        #region Delete

        /// <summary>
        /// Delete an existing TaskCategory
        /// </summary>
        /// <param name="id"></param>
        public void Delete(long id)
        {
            Service.Delete(id);
        }

        #endregion

        #region GetItem

        /// <summary>
        /// Fetch a TaskCategory by its ID, return null if not found
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public TaskCategoryData GetItem(long id)
        {
            string key = GetCacheKey(id);
            TaskCategoryData data = this[key] as TaskCategoryData;

            if (data == null)
            {
                // A null from the service gives another call next time.
                data = Service.GetItem(id);
                this.CacheItem(key, data);
            }
            return data;
        }

        #endregion

        #region GetList

        /// <summary>
        /// Fetch the list of TaskCategories matching criteria, an empty list or null if not found
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<TaskCategoryData> GetList(TaskCategoryCriteria criteria)
        {
            // Criteria key for the rows, and a separate key for the total, which a cache hit
            // cannot get from the service.
            string key = GetCacheKey(criteria);
            var cachedList = this.GetCachedList<TaskCategoryData>(key);
            string recordCountKey = GetPagingInfoTotalRecordsCacheKey(criteria);

            if (cachedList == null)
            {
                cachedList = Service.GetList(criteria);
                this.CacheList(cachedList, key, KeyPrefix);

                // A zero total is never stored, so hits after such a load leave criteria's total
                // untouched.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(recordCountKey, criteria.PagingInfo);
                }
            }
            else
            {
                PagingInfo info = GetCachedPagingInfo(recordCountKey);

                // The cached total replaces the caller's only when larger. Example: cached 8 over
                // caller 0 gives 8.
                if (info != null
                    && info.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = info.TotalRecords;
                }
            }

            return cachedList;
        }

        /// <summary>
        /// Fetch the list of TaskCategories matching criteria, an empty list or null if not found; thus updating criteria value with latest records totals
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        List<TaskCategoryData> ITaskCategoryManager.GetListRef(ref TaskCategoryCriteria criteria)
        {
            // Totals come back through the shared criteria object; the ref itself is left as
            // passed.
            return GetList(criteria);
        }

        #endregion

        #endregion

    }

    /// <summary>
    /// Implements the ITaskCommentManager which will act as an extra layer of caching between
    /// a service interface and the storage layer.
    /// </summary>
    public class TaskCommentCache : CacheService<ITaskCommentManager>, ITaskCommentManager
    {
        #region Constructors

        #region TaskCommentCache()

        /// <summary>
        /// Constructor for the CacheService
        /// </summary>
        public TaskCommentCache() { }

        #endregion

        #region TaskCommentCache(cacheSeconds)

        /// <summary>
        /// Constructor for the CacheService
        /// </summary>
        /// <param name="cacheSeconds">the cache life</param>
        public TaskCommentCache(int cacheSeconds) : base(cacheSeconds) { }

        #endregion

        #region TaskCommentCache(cacheSeconds, expirationType)

        /// <summary>
        /// Constructor for the CacheService
        /// </summary>
        /// <param name="cacheSeconds">cacheSeconds the cache life</param>
        /// <param name="expirationType">expirationType the type of cache expiration</param>
        public TaskCommentCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType) { }

        #endregion

        #endregion

        #region ITaskCommentManager Members

        #region Add

        /// <summary>
        /// Add a TaskComment
        /// </summary>
        /// <param name="taskCommentData"></param>
        /// <returns></returns>
        public TaskCommentData Add(TaskCommentData taskCommentData)
        {
            // Add, Update and Delete call the service only; no cached key is cleared here.
            return Service.Add(taskCommentData);
        }

        #endregion

        #region Update

        /// <summary>
        /// Update an existing TaskComment
        /// </summary>
        /// <param name="taskCommentData"></param>
        /// <returns></returns>
        public TaskCommentData Update(TaskCommentData taskCommentData)
        {
            return Service.Update(taskCommentData);
        }

        #endregion

        #region Delete

        /// <summary>
        /// Delete an existing TaskComment
        /// </summary>
        /// <param name="id"></param>
        public void Delete(long id)
        {
            Service.Delete(id);
        }

        #endregion

        #region GetItem

        /// <summary>
        /// Fetch a TaskComment by its ID, return null if not found
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public TaskCommentData GetItem(long id)
        {
            string key = GetCacheKey(id);
            TaskCommentData data = this[key] as TaskCommentData;

            if (data == null)
            {
                // A null result gives another service call on the next lookup.
                data = Service.GetItem(id);
                this.CacheItem(key, data);
            }
            return data;
        }

        #endregion

        #region GetList

        /// <summary>
        /// Fetch the list of Task Comments matching criteria, an empty list or null if not found
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<TaskCommentData> GetList(TaskCommentCriteria criteria)
        {
            // Rows are keyed by criteria. The total gets its own key, since a hit does not call
            // the service.
            string key = GetCacheKey(criteria);
            var cachedList = this.GetCachedList<TaskCommentData>(key);
            string recordCountKey = GetPagingInfoTotalRecordsCacheKey(criteria);

            if (cachedList == null)
            {
                cachedList = Service.GetList(criteria);
                this.CacheList(cachedList, key, KeyPrefix);

                // Totals of zero are not cached; a later hit then keeps whatever total the caller
                // passed.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(recordCountKey, criteria.PagingInfo);
                }
            }
            else
            {
                PagingInfo info = GetCachedPagingInfo(recordCountKey);

                // Only a larger cached total is copied. Example: cached 33 over caller 0 gives 33;
                // caller 40 stays 40.
                if (info != null
                    && info.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = info.TotalRecords;
                }
            }

            return cachedList;
        }

        /// <summary>
        /// Fetch the list of Task Comments matching criteria, an empty list or null if not found; thus updating criteria value with latest records totals
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        List<TaskCommentData> ITaskCommentManager.GetListRef(ref TaskCommentCriteria criteria)
        {
            // The total returns through criteria.PagingInfo; the ref variable is not reassigned.
            return GetList(criteria);
        }

        #endregion

        #endregion

        #region Properties

        #region KeyPrefix

        /// <summary>
        /// Prefix for the key in the CMSCache
        /// </summary>
        protected override string KeyPrefix
        {
            get { return "taskComment:"; }
        }

        #endregion

        #endregion

    }
}
