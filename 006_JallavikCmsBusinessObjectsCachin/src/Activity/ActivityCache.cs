using System;
using System.Collections.Generic;

using Jallavik.Cms.Activity;

namespace Jallavik.Cms.BusinessObjects.Caching.Activity
{
    /// <summary>
    /// Class that provides access to all Activity functionality. I.e. adding activity comments, retrieving activity, etc.
    /// </summary>
    /// <excludeForJallavikDocs />
    public class ActivityCache : CacheService<IActivity>, IActivity
    {
        #region Constructors
        /// <summary>
        /// default constructor
        /// </summary>
        public ActivityCache()
        {
        }

        /// <summary>
        /// One parameter constructor that initializes the cache lifetime for this instance.
        /// </summary>
        /// <param name="cacheSeconds">
        /// How many seconds to add to the end of object's lifetime if it's been requested.
        /// </param>
        public ActivityCache(Int32 cacheSeconds)
            : base(cacheSeconds)
        {
        }

        /// <summary>
        /// Two parameter constructor that initializes the cache lifetime and expiration method for this instance.
        /// </summary>
        /// <param name="cacheSeconds">
        /// How many seconds to add to the end of object's lifetime if it's been requested.
        /// </param>
        /// <param name="expirationType">
        /// Should object's expiration period be extended only when it's been accessed, or regardless?
        /// </param>
        public ActivityCache(Int32 cacheSeconds, Int32 expirationType)
            : base(cacheSeconds, expirationType)
        {
        }
        #endregion Constructors

        #region IActivity implementation

        /// <summary>
        /// Add a specific activity to the database.
        /// </summary>
        /// <param name="activity">ActivityData object.</param>
        /// <returns>The newly created ActivityData object.</returns>
        public ActivityData Add(ActivityData activity)
        {
            return Service.Add(activity);
        }

        /// <summary>
        /// Update a specific activity to the database.
        /// </summary>
        /// <param name="activity">ActivityData object.</param>
        /// <returns>The updated ActivityData object.</returns>
        public ActivityData Update(ActivityData activity)
        {
            return Service.Update(activity);
        }

        /// <summary>
        /// Delete a specific activity.
        /// </summary>
        /// <param name="id">The ID of the activity.</param>
        public void Delete(long id)
        {
            Service.Delete(id);
        }

        /// <summary>
        /// Get an activity using its ID.
        /// </summary>
        /// <param name="id">The ID associated with the activity.</param>
        /// <returns>Returns an ActivityData object.</returns>
        public ActivityData GetItem(long id)
        {
            // The "returnCommentCount:0:" prefix is the same leading text GetList passes to
            // CacheList. Change both together, or single reads and list-cached items will stop
            // sharing a key form.
            String key = "returnCommentCount:0:" + GetCacheKey(id);
            ActivityData ret = this[key] as ActivityData;
            
            // `as` gives null for a missing entry, a stored null or an entry of another type. In
            // all three cases the service is asked again.
            if (null == ret)
            {
                ret = Service.GetItem(id);
                CacheItem(key, ret);
            }

            return ret;
        }

        /// <summary>
        /// Get a list of activities using search criteria.
        /// </summary>
        /// <param name="criteria">An ActivityCriteria object includes information for searching and customizing results.</param>
        /// <returns>A list of ActivityData objects.</returns>
        public List<ActivityData> GetList(ActivityCriteria criteria)
        {
            string key = GetCacheKey(criteria);
            List<ActivityData> ret = GetCachedList<ActivityData>(key);
            // The paging key is built from the criteria alone. Every call with equal criteria
            // reads and writes the same total-records entry.
            string pagingKey = GetPagingInfoTotalRecordsCacheKey(criteria);

            // Calculate the number of pages and carry this info to required items in case we need
            // to requery.
            if (ret == null)
            {
                // The service fills criteria.PagingInfo.TotalRecords as part of this call. That is
                // why the paging entry is read from criteria only afterwards.
                ret = Service.GetList(criteria);
                CacheList(ret, key, "returnCommentCount:0:" + KeyPrefix );
                // A total of zero is never stored. After an empty result, a later cache hit leaves
                // the caller's TotalRecords as it was passed in.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(pagingKey, criteria.PagingInfo);
                }
            }
            else
            {
                var cachedPaging = GetCachedPagingInfo(pagingKey);
                // On a hit the service is not called, so the caller's total is only raised from
                // the stored one, never lowered. For example, a caller passing 0 gets 57 if 57 was
                // stored.
                if (cachedPaging != null && cachedPaging.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = cachedPaging.TotalRecords;
                }
            }

            return ret;
        }
        
        List<ActivityData> IActivity.GetListRef(ref Jallavik.Cms.Common.Criteria<ActivityProperty> criteria)
        {
            // An ActivityCriteria goes through the cached GetList; any other criteria goes to the
            // service as it is. The cached path never reassigns the ref parameter, so the caller
            // sees only changes made to the same object.
            var activityCriteria = criteria as ActivityCriteria;
            return activityCriteria != null ? GetList(activityCriteria) : Service.GetListRef(ref criteria);
        }
        
        List<ActivityData> IActivity.GetList(Jallavik.Cms.Common.Criteria<ActivityProperty> criteria)
        {
            var activityCriteria = criteria as ActivityCriteria;
            return activityCriteria != null ? GetList(activityCriteria) : Service.GetList(criteria);
        }

        public List<ActivityData> GetListForUser(Int64 userId, PagingInfo pagingInfo, Int32 returnCommentCount)
        {
            // The key holds userId, paging and returnCommentCount. Calls that differ only
            // in that count get separate cached lists.
            string key = GetCacheKey(userId, pagingInfo) + ":returnCommentCount:" + returnCommentCount.ToString();
            List<ActivityData> ret = GetCachedList<ActivityData>(key);

            if (ret == null)
            {
                ret = Service.GetListForUser(userId, pagingInfo, returnCommentCount);
                // returnCommentCount goes into the item prefix. An item cached here with count 0
                // gets the same key form that GetItem uses.
                CacheList(ret, key, "returnCommentCount:" + returnCommentCount.ToString() + ":" + KeyPrefix );
            }

            return ret;
        }

        public void UpdateActivityMessage(long activityId, int languageId, string message)
        {
            Service.UpdateActivityMessage(activityId, languageId, message);
        }

        public void AddActivityMessage(long activityId, int languageId, string message)
        {
            Service.AddActivityMessage(activityId, languageId, message);
        }

        public Jallavik.Cms.Messaging.CmsMessageDataCollection PrepareActivityTemplateMessages(ActivityData activity)
        {
            // The key covers activity id, type and site. An activity changing any of these gets a
            // separate entry.
            string key = GetCacheKey(activity);
            Jallavik.Cms.Messaging.CmsMessageDataCollection ret = this[key] as Jallavik.Cms.Messaging.CmsMessageDataCollection;

            if (ret == null)
            {
                ret = Service.PrepareActivityTemplateMessages(activity);
                CacheItem(key, ret);
            }

            return ret;
        }

        public void Publish(Jallavik.Cms.Activity.ActivityData activity)
        {
            Service.Publish(activity);
        }

        public Jallavik.Cms.Messaging.CmsMessageDataCollection GetActivityMessageTemplateCollection(Jallavik.Cms.Activity.ActivityData activity)
        {
            // activity.Id is not part of this key. Every activity of one type on one site shares
            // the cached template collection.
            string key = GetCacheKey(activity.ActivityTypeId, activity.SiteId);
            Jallavik.Cms.Messaging.CmsMessageDataCollection ret = this[key] as Jallavik.Cms.Messaging.CmsMessageDataCollection;

            if (ret == null)
            {
                ret = Service.GetActivityMessageTemplateCollection(activity);
                CacheItem(key, ret);
            }

            return ret;
        }

        public bool IsActivityPublishingEnabled
        {
            get
            {
                return Service.IsActivityPublishingEnabled;
            }
        }

        public bool IsSiteActivityPublishingEnabled(long siteId = 0)
        {
            return Service.IsSiteActivityPublishingEnabled(siteId);
        }

        public void EnableActivityPublishing(long siteId = 0)
        {
            Service.EnableActivityPublishing(siteId);
        }

        public void DisableActivityPublishing(long siteId = 0)
        {
            Service.DisableActivityPublishing(siteId);
        }

        public bool IsActivityEmailReplyEnabled
        {
            get { return Service.IsActivityEmailReplyEnabled; }
        }

        public bool IsSiteActivityEmailReplyEnabled(long siteId = 0)
        {
            return Service.IsSiteActivityEmailReplyEnabled(siteId);
        }

        public void EnableActivityEmailReply(long siteId = 0)
        {
            Service.EnableActivityEmailReply(siteId);
        }

        public void DisableActivityEmailReply(long siteId = 0)
        {
            Service.DisableActivityEmailReply(siteId);
        }
        /// <summary>
        /// Purging goes straight to the service; nothing is cleared from this cache here.
        /// </summary>
        public void PurgeActivity(DateTime purgeActivity)
        {
            Service.PurgeActivity(purgeActivity);
        }
        #endregion IActivity implementation

        #region Helpers

        protected override string KeyPrefix
        {
            // Keys built from this prefix have no separator before what follows. For example, user
            // 42 gives "activityuser:42" followed by the paging key.
            get { return "activity"; }
        }

        string GetCacheKey(long userId, PagingInfo pagingInfo)
        {
            // A fresh criteria carries only the paging. ToCacheKey then reflects page settings and
            // nothing else from the caller.
            ActivityCriteria criteria = new ActivityCriteria();
            criteria.PagingInfo = pagingInfo;
            return KeyPrefix + "user:" + userId + criteria.ToCacheKey();
        }

        string GetCacheKey(ActivityData activity)
        {
            // These template keys do not start with KeyPrefix. They sit outside the "activity" key
            // form used by the other reads.
            return "CmsMessageDataCollection:" + activity.Id + ":typeId:" + activity.ActivityTypeId + ":siteId:" + activity.SiteId;
        }

        string GetCacheKey(long activityTypeId, long siteId)
        {
            return "CmsMessageDataCollection:" + "typeId:" + activityTypeId + ":siteId:" + siteId;
        }

        #endregion Helpers

    }
}
