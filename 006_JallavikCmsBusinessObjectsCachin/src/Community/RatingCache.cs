namespace Jallavik.Cms.BusinessObjects.Caching.Community
{
    using System.Collections.Generic;
    using System.Linq;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Community;

    /// <summary>
    /// Caches a list of ratings.
    /// </summary>
    internal class RatingCache : CacheService<IRatingManager>, IRatingManager, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the RatingCache class.
        /// </summary>
        public RatingCache()
            : base()
        {
        }

        /// <summary>
        /// Initializes a new instance of the RatingCache class.
        /// </summary>
        /// <param name="cacheSeconds">The cache seconds.</param>
        public RatingCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        /// <summary>
        /// Initializes a new instance of the RatingCache class.
        /// </summary>
        /// <param name="cacheSeconds">The cache seconds.</param>
        /// <param name="expirationType">The expiration type.</param>
        public RatingCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        {
        }

        #region IRatingManager Members

        /// <summary>
        /// Add a new rating.
        /// </summary>
        /// <param name="ratingData">The ratingData to add.</param>
        /// <returns>The ratingData that was added.</returns>
        public RatingData Add(RatingData ratingData)
        {
            // Adding a rating clears the rating segment so cached lists and statistics are rebuilt.
            RatingData data = this.Service.Add(ratingData);
            this.InvalidateCacheSegment(this.KeyPrefix);
            return data;
        }

        /// <summary>
        /// Updates an existing rating.
        /// </summary>
        /// <param name="ratingData">The rating to update.</param>
        /// <returns>The rating that was updated.</returns>
        public RatingData Update(RatingData ratingData)
        {
            RatingData data = this.Service.Update(ratingData);
            // The cached entry is cleared only after the service update returns. If the update
            // throws, the entry stays. Cached lists list this rating's key as a dependency (see
            // CacheList).
            this.InvalidateCacheSegment(this.GetCacheKey(ratingData.Id));
            this.InvalidateCacheSegment(this.KeyPrefix);

            return data;
        }

        /// <summary>
        /// Delete the rating.
        /// </summary>
        /// <param name="ratingId">The rating id to delete.</param>
        public void Delete(long ratingId)
        {
            this.Service.Delete(ratingId);
            // Cleared after the service delete, using the same per-rating key that cached lists
            // depend on.
            this.InvalidateCacheSegment(this.GetCacheKey(ratingId));
            this.InvalidateCacheSegment(this.KeyPrefix);
        }

        /// <summary>
        /// Purges ratings for a specified content or library item
        /// </summary>
        /// <param name="objectId">The ID of the content or library item</param>
        /// <param name="objectType">The type of the object whose ratings are being purged.</param>
        /// <param name="startDate">The beginning period for how far back ratings are purged</param>
        /// <param name="endDate">The ending period for how far back ratings are purged</param>
        public void Purge(long objectId, EkEnumeration.CMSObjectTypes objectType, System.DateTime startDate, System.DateTime endDate)
        {
            // Purges pass straight to the service.
            this.Service.Purge(objectId, objectType, startDate, endDate);
        }

        /// <summary>
        /// Purges ratings for a specified content or library item
        /// </summary>
        /// <param name="objectId">The ID of the content or library item</param>
        /// <param name="objectType">The type of the object whose ratings are being purged.</param>
        /// <param name="startDate">The beginning period for how far back ratings are purged</param>
        /// <param name="endDate">The ending period for how far back ratings are purged</param>
        /// <param name="ratingState">The state of the rating (two of many: Archive, Promoted)</param>
        public void Purge(long objectId, EkEnumeration.CMSObjectTypes objectType, System.DateTime startDate, System.DateTime endDate, EkEnumeration.RatingState ratingState)
        {
            this.Service.Purge(objectId, objectType, startDate, endDate, ratingState);
        }

        /// <summary>
        /// Gets an existing rating.
        /// </summary>
        /// <param name="ratingId">ID of the rating to be retrieved</param>
        /// <returns>The rating with the given ID</returns>
        public RatingData GetItem(long ratingId)
        {
            string key = this.GetCacheKey(ratingId);
            RatingData cachedItem = this[key] as RatingData;

            if (cachedItem == null)
            {
                cachedItem = this.Service.GetItem(ratingId);
                // Single ratings carry both segment keys, so clearing either segment covers them.
                this.CacheItem(key, cachedItem, this.CreateSegmentKeys());
            }

            return cachedItem;
        }

        /// <summary>
        /// Gets a collection of rattings.
        /// </summary>
        /// <param name="criteria">Used to get the rating.</param>
        /// <returns>Returns a collection of ratings</returns>
        public List<RatingData> GetList(RatingCriteria criteria)
        {
            string key = this.GetCacheKey(criteria);
            List<RatingData> cachedList = this.GetCachedList<RatingData>(key);
            string pagingInfoKey = this.GetPagingInfoTotalRecordsCacheKey(criteria);

            if (cachedList == null)
            {
                cachedList = this.Service.GetList(criteria);
                // This calls the two-argument overload in this class, which adds one dependency
                // key per rating in the list.
                this.CacheList(key, cachedList);

                // A paging total is cached only when the service reported more than zero records.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    this.CacheItem(pagingInfoKey, criteria.PagingInfo);
                }
            }
            else
            {
                PagingInfo cachedPagingInfo = this.GetCachedPagingInfo(pagingInfoKey);
                // On a cache hit, a larger cached total is copied onto the caller's PagingInfo. It
                // is never lowered.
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
        List<RatingData> IRatingManager.GetListRef(ref RatingCriteria criteria)
        {
            // The criteria are not reassigned; paging data is set on criteria.PagingInfo by
            // GetList.
            return this.GetList(criteria);
        }

        /// <summary>
        /// Retrieve the ratings statistics for a given item.
        /// </summary>
        /// <param name="objectId">Id of the object.</param>
        /// <param name="objectType">Type of the object.</param>
        /// <returns>The ratings statistics.</returns>
        public RatingStatisticData GetStatistics(long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            // Statistics use the type-and-id key, which does not clash with per-rating keys.
            string key = this.GetCacheKey(objectType, objectId);
            RatingStatisticData cachedItem = this[key] as RatingStatisticData;

            if (cachedItem == null)
            {
                cachedItem = this.Service.GetStatistics(objectId, objectType);
                // Statistics are cached with the rating segment keys.
                this.CacheItem(key, cachedItem, this.CreateSegmentKeys());
            }

            return cachedItem;
        }
        #endregion

        /// <summary>
        /// Gets the cache key for the given object type and id.
        /// </summary>
        /// <param name="objectType">Type of the object.</param>
        /// <param name="objectId">The object id</param>
        /// <returns>The cache key.</returns>
        private string GetCacheKey(EkEnumeration.CMSObjectTypes objectType, long objectId)
        {
            // The prefix has no trailing separator, so the id follows it directly. For example, id
            // 42 gives "Segment:Jallavik:Rating42:Type:" followed by the enum name.
            string key = this.KeyPrefix + objectId + ":Type:" + objectType.ToString();
            return key;
        }

        /// <summary>
        /// Cache a list of ratings.
        /// </summary>
        /// <param name="list">The list to cache</param>
        /// <param name="listKey">The key used to cache the list</param>
        protected void CacheList(string listKey, List<RatingData> list)
        {
            // CreateSegmentKeys returns a new list, so adding to it changes no shared state.
            List<string> keys = this.CreateSegmentKeys();

            // First add the item keys as dependencies
            keys.AddRange(list.Select(data => this.GetCacheKey(data.Id)));
            // The dependencies are the two segments plus one key per rating. For example, three
            // ratings give five keys; an empty list gives only the two segments.
            this.CacheList(list, listKey, this.KeyPrefix, keys.ToArray());
        }

        /// <summary>
        /// Gets the cache key prefix.
        /// </summary>
        protected override string KeyPrefix
        {
            get
            {
                // The prefix is the same string as the second segment key.
                return "Segment:Jallavik:Rating";
            }
        }

        /// <summary>
        /// Creates a keys for a managers segment.
        /// </summary>
        /// <returns>List of strings.</returns>
        protected override List<string> CreateSegmentKeys()
        {
            // We want to create a dependency on rating manager globally. Then we add more segment for unique delete
            // scenario.
            List<string> keys = new List<string>()
            {
                "Segment:Jallavik",
                "Segment:Jallavik:Rating"
            };
            // A new list is built on each call because CacheList adds item keys to it.
            return keys;
        }
    }
}
