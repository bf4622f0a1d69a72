namespace Jallavik.Cms.BusinessObjects.Caching.Content
{
    using System;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;

    /// <summary>
    /// Provides caching functions for content ratings.
    /// </summary>
    internal class ContentRatingCache : CacheService<IContentRatingManager>, IContentRatingManager
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the ContentRatingCache class.
        /// </summary>
        public ContentRatingCache()
            : base()
        {
        }

        /// <summary>
        /// Initializes a new instance of the ContentRatingCache class.
        /// </summary>
        /// <param name="cacheSeconds">The cache.</param>
        public ContentRatingCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        /// <summary>
        /// Initializes a new instance of the ContentRatingCache class.
        /// </summary>
        /// <param name="cacheSeconds">Amount of seconds until the object expires.</param>
        /// <param name="expirationType">Expiration type for setting cache expiration time.</param>
        public ContentRatingCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        {
        }

        /// <summary>
        /// Returns the cache key that will be used to cache the object.
        /// </summary>
        protected override string KeyPrefix
        {
            get
            {
                return "contentrating:";
            }
        }

        #endregion

        #region ContentRatingManager Members

        /// <summary>
        /// Adds content ratings
        /// </summary>
        /// <param name="contentRating">Content rating to add.</param>
        /// <returns>The content rating added.</returns>
        public ContentRatingData Add(ContentRatingData contentRating)
        {
            // None of the write methods here removes cached rating items or lists; they pass
            // straight to the service.
            return base.Service.Add(contentRating);
        }

        /// <summary>
        /// Updates a content ratings.
        /// </summary>
        /// <param name="contentRating">Content rating to update.</param>
        /// <returns>The updated content rating.</returns>
        public ContentRatingData Update(ContentRatingData contentRating)
        {
            return base.Service.Update(contentRating);
        }

        /// <summary>
        /// Destroys a Content rating.
        /// </summary>
        /// <param name="contentRatingId">Content rating identifier</param>
        public void Delete(long contentRatingId)
        {
            base.Service.Delete(contentRatingId);
        }

        /// <summary>
        /// Removes all content ratings before a specific date.
        /// </summary>
        /// <param name="contentId">Identffif for content item.</param>
        /// <param name="startDate">Start date to remove ratings before.</param>
        /// <param name="endDate">End date to remove ratings before.</param>
        public void Purge(long contentId, DateTime startDate, DateTime endDate)
        {
            base.Service.Purge(contentId, startDate, endDate);
        }

        /// <summary>
        /// Retrieves a specific content rating.
        /// </summary>
        /// <param name="contentRatingId">Primary key.</param>
        /// <returns>The requested content rating.</returns>
        public ContentRatingData GetItem(long contentRatingId)
        {
            string itemKey = GetCacheKey(contentRatingId);
            ContentRatingData item = base[itemKey] as ContentRatingData;

            if (item == null)
            {
                // Whatever the service returns is handed to CacheItem, null included.
                item = base.Service.GetItem(contentRatingId);
                CacheItem(itemKey, item);
            }

            return item;
        }

        /// <summary>
        /// Returns a list of content ratings.
        /// </summary>
        /// <param name="criteria">Contains criteria to filter content ratings, sort records, and page results.</param>
        /// <returns>A list of content ratings.</returns>
        public System.Collections.Generic.List<ContentRatingData> GetList(ContentRatingCriteria criteria)
        {
            // Items and lists use the base criteria key. The total uses
            // GetPagingInfoTotalRecordsCacheKey with no suffix.
            string listKey = GetCacheKey(criteria);
            System.Collections.Generic.List<ContentRatingData> list = GetCachedList<ContentRatingData>(listKey);

            string totalRecordsKey = GetPagingInfoTotalRecordsCacheKey(criteria);

            if (list == null)
            {
                list = base.Service.GetList(criteria);

                CacheList(list, listKey, KeyPrefix);

                //// ContentManager.GetList does not use a separate data access call to retrieve the total record count. The repository of records found is transformed fully to arive at the full record set then paged on the middle tier. Cache the total paging info to avoid querying for a second time.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    // Only a positive total is stored, because on a list hit it is the only source
                    // of the count.
                    CacheItem(totalRecordsKey, criteria.PagingInfo);
                }
            }
            else
            {
                // On a list hit the cached total is copied into the caller's criteria and can only
                // raise it: a cached 40 over a caller's 0 gives 40.
                PagingInfo pagingInfo = GetCachedPagingInfo(totalRecordsKey);

                if (pagingInfo != null && pagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = pagingInfo.TotalRecords;
                }
            }

            return list;
        }

        /// <summary>
        /// Returns a list of content ratings.
        /// </summary>
        /// <param name="criteria">Contains criteria to filter content ratings, sort records, and page results.</param>
        /// <returns>A list of content ratings.</returns>
        System.Collections.Generic.List<ContentRatingData> IContentRatingManager.GetListRef(ref ContentRatingCriteria criteria)
        {
            // criteria is a reference type, so paging totals set by GetList reach the caller
            // without reassigning the ref.
            return GetList(criteria);
        }

        #endregion
    }
}
