using System;
using System.Collections.Generic;

using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.BusinessObjects.Caching.Activity
{
    /// <summary>
    /// Class that provides access to all ActivityStream functionality. I.e. retrieving activity stream, etc.
    /// </summary>
    /// <excludeForJallavikDocs />
    public class ActivityStreamCache : CacheService<IActivityStream>, IActivityStream
    {
        #region Constructors
        /// <summary>
        /// default constructor
        /// </summary>
        public ActivityStreamCache()
        {
        }

        /// <summary>
        /// One parameter constructor that initializes the cache lifetime for this instance.
        /// </summary>
        /// <param name="cacheSeconds">
        /// How many seconds to add to the end of object's lifetime if it's been requested.
        /// </param>
        public ActivityStreamCache(Int32 cacheSeconds)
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
        public ActivityStreamCache(Int32 cacheSeconds, Int32 expirationType)
            : base(cacheSeconds, expirationType)
        {
        }
        #endregion Constructors

        protected override string KeyPrefix
        {
            // The trailing colon separates this prefix from the criteria key.
            get { return "activityStream:"; }
        }

        #region IActivityStream implementation

        /// <summary>
        /// Retrieve the user's activity stream.
        /// </summary>
        /// <param name="userId">User id.</param>
        public List<ActivityData> GetUserActivityStream(Criteria<ActivityProperty> criteria, long userId)
        {
            // The user id is appended after the criteria key. Two users with equal criteria still
            // get separate lists.
            string key = GetCacheKey<ActivityProperty>(criteria) + ":user:" + userId;
            var ret = GetCachedList<ActivityData>(key);
            // The paging key also carries the user id, so each user keeps a separate stored total.
            string pagingKey = GetPagingInfoTotalRecordsCacheKey(criteria) + ":user:" + userId;
            
            // Calculate the number of pages and carry this info to required items in case we need
            // to requery.
            if (ret == null)
            {
                ret = Service.GetUserActivityStream(criteria, userId);
                CacheList(ret, key, KeyPrefix);
                // A zero total is not stored.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(pagingKey, criteria.PagingInfo);
                }
            }
            else
            {
                var cachedPaging = GetCachedPagingInfo(pagingKey);
                if (cachedPaging != null && cachedPaging.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = cachedPaging.TotalRecords;
                }
            }

            return ret;
        }

        public void SendActivityToAllStreams(long activityId)
        {
            // Stream writes go straight to the service. Cached user streams stay until they expire
            // or are cleared elsewhere.
            Service.SendActivityToAllStreams(activityId);
        }

        public void SendActivityToStreams(long activityId)
        {
            Service.SendActivityToStreams(activityId);
        }

        public void SendActivityToStreams(ActivityData activity)
        {
            Service.SendActivityToStreams(activity);
        }

        public void SendActivityToUsersStream(long activityId, long userId)
        {
            Service.SendActivityToUsersStream(activityId, userId);
        }

        #endregion IActivityStream implementation
    }
}
