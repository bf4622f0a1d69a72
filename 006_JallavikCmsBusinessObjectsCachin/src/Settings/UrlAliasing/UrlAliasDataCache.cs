namespace Jallavik.Cms.BusinessObjects.Caching.Settings.UrlAliasing
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Settings.UrlAliasing;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;

    /// <summary>
    /// Caching wrapper over IAliasManager. Items are tagged per target id, target type and
    /// language, so writes can drop every entry for one target.
    /// </summary>
    public class UrlAliasDataCache : CacheService<IAliasManager>, IAliasManager
    {
        public UrlAliasDataCache() : base() { }

        public UrlAliasDataCache(int cacheSeconds): base(cacheSeconds) { }

        /// <summary>
        /// Creates and configures the UrlAliasDataCache.  This service caches the UrlAliasData.
        /// </summary>
        /// <param name="cacheSeconds">Expiration time in seconds</param>
        /// <param name="expirationType">Type of expiration</param>
        public UrlAliasDataCache(int cacheSeconds, int expirationType): base(cacheSeconds, expirationType) { }

        protected override string KeyPrefix
        {
            get { return "urlAliasMappingData:"; }
        }

        #region IAliasManager Members

        public AliasData GetTarget(Uri url, long LanguageId)
        {
            // The URL and language id are joined with no separator.
            string cacheKey = "AliasMapping:" + url + LanguageId;

            AliasData data = this[cacheKey] as AliasData;
            if (data == null)
            {
                data = this.Service.GetTarget(url, LanguageId);
                // Only results with a non-zero Id are cached. A null or Id 0 result reaches the
                // service on every call.
                if (data != null && data.Id != 0)
                {
                    this.CacheItem(cacheKey, data);
                }
            }

            return data;
        }

        /// <summary>
        /// Create an UrlAliasManager object
        /// </summary>
        /// <returns>The created object</returns>
        public AliasData Add(AliasData data)
        {
            // Drops the NonAlias segment before the write passes through.
            this.InvalidateCacheSegment("Segment:Jallavik:UrlAliasing:NonAlias");

            return this.Service.Add(data);
        }

        /// <summary>
        /// Update a UrlAliasManagerdata object
        /// </summary>
        public AliasData Update(AliasData data)
        {
            // Update the item
            data = this.Service.Update(data);

            // Invalidate by data key
            string cacheKey = this.GetCacheKey(data.Id);
            // The updated data from Service supplies the Id and target fields used for these keys,
            // which is why the write comes first.
            this.CacheManager.Invalidate(cacheKey);

            // Invalidate by cache segment
            this.InvalidateCacheSegment(string.Format(
                "Segment:Jallavik:UrlAliasing:AliasData:ObjectId:{0}:ObjectType:{1}:LanguageID:{2}",
                data.TargetId,
                data.TargetType,
                data.LanguageId));

            // The NonAlias segment is dropped here as well, matching Add.
            this.InvalidateCacheSegment("Segment:Jallavik:UrlAliasing:NonAlias");

            // Return the data
            return data;
        }

        /// <summary>
        /// Delete a UrlAliasManagerdata object
        /// </summary>
        public void Delete(long AliasId)
        {
            // Need to get the data object for segment keys
            AliasData dataToDelete = this.GetItem(AliasId);

            // Invalidate by data key
            this.Service.Delete(AliasId);
            // The item key is dropped only after the service delete has run.
            string cacheKey = this.GetCacheKey(AliasId);
            this.CacheManager.Invalidate(cacheKey);

            // Invalidate by cache segment
            if (dataToDelete != null)
            {
                this.InvalidateCacheSegment(string.Format(
                    "Segment:Jallavik:UrlAliasing:AliasData:ObjectId:{0}:ObjectType:{1}:LanguageID:{2}",
                    dataToDelete.TargetId,
                    dataToDelete.TargetType,
                    dataToDelete.LanguageId));
            }
        }

        /// <summary>
        /// Delete all aliases
        /// </summary>
        public void DeleteAll()
        {
            this.Service.DeleteAll();
            // Every item from GetItem carries this segment, and so do regex alias targets, so this
            // clears all of them.
            this.InvalidateCacheSegment("Segment:Jallavik:UrlAliasing");
        }

        /// <summary>
        /// Get a UrlAlias type
        /// </summary>
        public AliasData GetItem(long AliasId)
        {
            // Create the cache key
            string cacheKey = this.GetCacheKey(AliasId);

            // Attempt to retrieve the data from cache
            AliasData mgrdata = this[cacheKey] as AliasData;

            if (mgrdata == null)
            {
                // On a cache miss, call the service
                mgrdata = this.Service.GetItem(AliasId);
                // Each item carries three segments: global, UrlAliasing, and one per target.
                // TargetId 15 with LanguageId 1033 gives a segment ending in
                // "ObjectId:15:ObjectType:<type>:LanguageID:1033", which Update and Delete
                // invalidate.
                if (mgrdata != null)
                {
                    this.CacheItem(cacheKey, mgrdata, new string[] {
                        "Segment:Jallavik",
                        "Segment:Jallavik:UrlAliasing",
                        string.Format("Segment:Jallavik:UrlAliasing:AliasData:ObjectId:{0}:ObjectType:{1}:LanguageID:{2}", mgrdata.TargetId, mgrdata.TargetType, mgrdata.LanguageId)
                    });
                }
            }

            return mgrdata;
        }

        /// <summary>
        /// Get the aliases matching the criteria
        /// </summary>
        public List<AliasData> GetList(AliasCriteria criteria)
        {
            // Lists are never cached, so every call reaches the service.
            return this.Service.GetList(criteria);
        }

        List<AliasData> IAliasManager.GetListRef(ref AliasCriteria criteria)
        {
            return this.GetList(criteria);
        }

        /// <summary>
        /// Get the default alias for a TargetId and LanguageId
        /// </summary>
        public AliasData GetAlias(long TargetId, int LanguageId, EkEnumeration.TargetType targetType)
        {
            // Create the cache key
            string cacheKey = "DefaultAlias:" + TargetId + LanguageId + targetType;

            // Attempt to retrieve the data from cache
            AliasData data = this[cacheKey] as AliasData;
            // The key joins target id, language id and type with no separator.
            if (data == null)
            {
                // On a cache miss, call the service
                data = this.Service.GetAlias(TargetId, LanguageId, targetType);
                // Only an alias with non-empty text is cached. An empty alias goes back to the
                // service on the next call.
                if (data != null && !String.IsNullOrEmpty(data.Alias))
                {
                    this.CacheItem(cacheKey, data);
                }
            }

            return data;
        }

        /// <summary>
        /// Passes straight through and drops no cached "DefaultAlias:" entries.
        /// </summary>
        public void SetDefault(long TargetId, int LanguageId, EkEnumeration.TargetType targetType, long defaultAliasId)
        {
            this.Service.SetDefault(TargetId, LanguageId, targetType, defaultAliasId);
        }

        /// <summary>
        /// Check if the given alias is a valid alias name
        /// </summary>
        /// <returns>true if Valid</returns>
        public bool IsValidJallavikAlias(string AliasName)
        {
            return this.Service.IsValidJallavikAlias(AliasName);
        }

        /// <summary>
        /// Resets aliases based on content expiration
        /// </summary>
        /// <param name="theTargetId">the target id of the content to check</param>
        /// <param name="theLanguageId">the language id of the content</param>
        public void UpdateAliasForContentExpire(long theTargetId, int theLanguageId, bool isRestored = false)
        {
            // Passes straight through and drops no cache entries.
            this.Service.UpdateAliasForContentExpire(theTargetId, theLanguageId, isRestored);
        }
        #endregion
    }
}
