using System;
using System.Collections.Generic;

using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.BusinessObjects.Caching.Activity
{
    /// <summary>
    /// Class that provides access to all Activity Type functionality.
    /// </summary>
    /// <excludeForJallavikDocs />
    public class ActivityTypeCache : CacheService<IActivityType>, IActivityType
    {
        #region Constructors
        /// <summary>
        /// default constructor
        /// </summary>
        public ActivityTypeCache()
        {
        }

        /// <summary>
        /// One parameter constructor that initializes the cache lifetime for this instance.
        /// </summary>
        /// <param name="cacheSeconds">
        /// How many seconds to add to the end of object's lifetime if it's been requested.
        /// </param>
        public ActivityTypeCache(Int32 cacheSeconds)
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
        public ActivityTypeCache(Int32 cacheSeconds, Int32 expirationType)
            : base(cacheSeconds, expirationType)
        {
        }
        #endregion Constructors

        protected override string KeyPrefix
        {
            get
            {
                // Keys built from this prefix carry a trailing colon before the id or criteria
                // text.
                return "activityType:";
            }
        }

        #region IActivityType implementation
        /// <summary>
        /// Add an activity type
        /// </summary>
        /// <param name="activityTypeData">ActivityTypeData object.</param>
        /// <returns>New ActivityTypeData object.</returns>
        public ActivityTypeData Add(ActivityTypeData activityTypeData)
        {
            // Writes pass through without clearing any cached type or list.
            return Service.Add(activityTypeData);
        }

        /// <summary>
        /// Update an activity type. If the user submits an ID which corresponds to a non-existing
        /// activity type, they'll receive back an InvalidStatus.
        /// </summary>
        /// <param name="activityTypeData">ActivityTypeData object.</param>
        /// <returns>ActivityTypeData object.</returns>
        public ActivityTypeData Update(ActivityTypeData activityTypeData)
        {
            return Service.Update(activityTypeData);
        }

        /// <summary>
        /// Delete an activity type
        /// </summary>
        /// <param name="id">The ID of the activity type.</param>
        public void Delete(long id)
        {
            Service.Delete(id);
        }

        /// <summary>
        /// Get an activity type.
        /// </summary>
        /// <param name="id">The ID associated with the activity type.</param>
        /// <returns>ActivityTypeData object.</returns>
        public ActivityTypeData GetItem(long id)
        {
            // Types are keyed by id only. A missing type is looked up again on every call.
            string key = GetCacheKey(id);
            ActivityTypeData ret = this[key] as ActivityTypeData;


            if (null == ret)
            {
                ret = Service.GetItem(id);
                CacheItem(key, ret);
            }

            return ret;
        }

        /// <summary>
        /// Retrieve a list of activity types.
        /// </summary>
        /// <param name="criteria">An ActivityTypeCriteria object includes information for searching and customizing results.</param>
        /// <returns>A list of ActivityTypeData objects.</returns>
        /// <remarks>
        /// If the user submits one with a CurrentPage of 0, they'll receive back an InvalidArguements status 
        /// code with 0 records returned.
        /// </remarks>
        public List<ActivityTypeData> GetList(Jallavik.Cms.Common.Criteria<ActivityTypeProperty> criteria)
        {
            string key = GetCacheKey<ActivityTypeProperty>(criteria);
            List<ActivityTypeData> ret = GetCachedList<ActivityTypeData>(key);
            // Paging totals are keyed by criteria alone.
            string pagingKey = GetPagingInfoTotalRecordsCacheKey(criteria);
            
            // Calculate the number of pages and carry this info to required items in case we need
            // to requery.
            if (ret == null)
            {
                // The service fills in TotalRecords on the criteria during this call.
                ret = Service.GetList(criteria);
                CacheList(ret, key, KeyPrefix);
                // A zero total, such as from a CurrentPage of 0, is not stored.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(pagingKey, criteria.PagingInfo);
                }
            }
            else
            {
                var cachedPaging = GetCachedPagingInfo(pagingKey);
                // The caller's total is only raised from the stored value, never lowered.
                if (cachedPaging != null && cachedPaging.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = cachedPaging.TotalRecords;
                }
            }

            return ret;
        }
        
        List<ActivityTypeData> IActivityType.GetListRef(ref Criteria<ActivityTypeProperty> criteria)
        {
            // The ref is not reassigned here.
            return GetList(criteria);
        }

        #endregion IActivityType implementation
    }
}
