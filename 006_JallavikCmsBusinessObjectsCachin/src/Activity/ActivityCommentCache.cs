using System;
using System.Collections.Generic;

using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.BusinessObjects.Caching.Activity
{
    /// <summary>
    /// Class that provides access to all Activity Comment functionality. I.e. adding activity comments, retrieving activity comments, etc.
    /// </summary>
    /// <excludeForJallavikDocs />
    public class ActivityCommentCache : CacheService<IActivityComment>, IActivityComment
    {
        #region Constructors
        /// <summary>
        /// default constructor
        /// </summary>
        public ActivityCommentCache()
        {
        }

        /// <summary>
        /// One parameter constructor that initializes the cache lifetime for this instance.
        /// </summary>
        /// <param name="cacheSeconds">
        /// How many seconds to add to the end of object's lifetime if it's been requested.
        /// </param>
        public ActivityCommentCache(Int32 cacheSeconds)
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
        public ActivityCommentCache(Int32 cacheSeconds, Int32 expirationType)
            : base(cacheSeconds, expirationType)
        {
        }
        #endregion Constructors

        protected override string KeyPrefix
        {
            get
            {
                // The "Segment:" form matches the segment names used by the campaign management
                // caches.
                return "Segment:ActivityComment";
            }
        }

        #region IActivityComment implementation

        /// <summary>
        /// Add a comment to the database.
        /// </summary>
        /// <param name="activitycommentData">ActivityCommentData object.</param>
        /// <returns>ActivityCommentData object.</returns>
        public ActivityCommentData Add(ActivityCommentData activitycommentData)
        {
            return Service.Add(activitycommentData);
        }

        /// <summary>
        /// Update a comment in the database.
        /// </summary>
        /// <param name="activitycommentData">ActivityCommentData object.</param>
        /// <returns>ActivityCommentData object.</returns>
        public ActivityCommentData Update(ActivityCommentData activitycommentData)
        {
            ActivityCommentData ret = Service.Update(activitycommentData);
            // The service hands back the caller's object, so the cached entries are dropped
            // rather than replaced: the one GetItem reads and the one a cached list holds.
            InvalidateCacheSegment(GetCacheKey(activitycommentData.Id));
            InvalidateCacheSegment(KeyPrefix + activitycommentData.Id);
            return ret;
        }

        /// <summary>
        /// Delete a specific comment
        /// </summary>
        /// <param name="id">The ID of the comment.</param>
        public void Delete(long id)
        {
            Service.Delete(id);
        }

        /// <summary>
        /// Get a comment using its ID.
        /// </summary>
        /// <param name="id">The ID associated with the comment.</param>
        /// <returns>Returns a ActivityCommentData object.</returns>
        public ActivityCommentData GetItem(long id)
        {
            // Comments are keyed by id only. A null or missing result is fetched from the service
            // again on each call.
            string key = GetCacheKey(id);
            ActivityCommentData ret = this[key] as ActivityCommentData;


            if (null == ret)
            {
                ret = Service.GetItem(id);
                CacheItem(key, ret);
            }

            return ret;
        }

        /// <summary>
        /// Get a list of comments using conditions and criteria.  Returns full details of the comments meeting the specification.
        /// </summary>
        /// <param name="criteria">An ActivityCommentCriteria object includes information for searching and customizing results.</param>
        /// <returns>A list of ActivityCommentData objects.</returns>
        public List<ActivityCommentData> GetList(Criteria<ActivityCommentProperty> criteria)
        {
            string key = GetCacheKey<ActivityCommentProperty>(criteria);
            List<ActivityCommentData> ret = GetCachedList<ActivityCommentData>(key);
            // Paging totals are keyed by criteria. Equal criteria share one stored total.
            string pagingKey = GetPagingInfoTotalRecordsCacheKey(criteria);
            
            // Calculate the number of pages and carry this info to required items in case we need
            // to requery.
            if (ret == null)
            {
                ret = Service.GetList(criteria);
                // KeyPrefix is passed as the prefix for the items of the list.
                CacheList(ret, key, KeyPrefix);
                // A zero total is not stored. A later hit then leaves the caller's TotalRecords
                // untouched.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(pagingKey, criteria.PagingInfo);
                }
            }
            else
            {
                var cachedPaging = GetCachedPagingInfo(pagingKey);
                // The total is only raised from the stored value. For example, 0 passed in with
                // 120 stored becomes 120.
                if (cachedPaging != null && cachedPaging.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = cachedPaging.TotalRecords;
                }
            }

            return ret;
        }
        
        List<ActivityCommentData> IActivityComment.GetListRef(ref Jallavik.Cms.Common.Criteria<ActivityCommentProperty> criteria)
        {
            // The ref is not reassigned. Callers see paging totals only through the criteria
            // object they passed.
            return GetList(criteria);
        }

        #endregion IActivityComment implementation
    }
}
