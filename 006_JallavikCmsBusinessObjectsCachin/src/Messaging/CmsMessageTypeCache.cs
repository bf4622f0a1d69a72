namespace Jallavik.Cms.BusinessObjects.Caching.Messaging
{
    using System.Collections.Generic;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Messaging;

    /// <summary>
    /// This class handles and manages cache data related to CmsMessageType.
    /// 
	/// This class is left unsealed to accomodate Jallavik.Cms.Browsing.API.Content.Caching.Messaging.CmsMessageTypeCache partner class
    /// </summary>
    public class CmsMessageTypeCache : CacheService<ICmsMessageType>, ICmsMessageType
    {
		#region Constructors

		public CmsMessageTypeCache()
		{
		}

		public CmsMessageTypeCache(int cacheSeconds)
			: base(cacheSeconds)
		{
		}

		public CmsMessageTypeCache(int cacheSeconds, int expirationType)
			: base(cacheSeconds, expirationType)
		{
		}
		#endregion

        #region Properties

        protected override string KeyPrefix
        {
            get
            {
                return "cmsMessageTypeCache:";
            }
        }

        #endregion

        #region Add/Update/Delete

        /// <summary>
        /// Adds the given item to the data store. 		
        /// </summary>
        /// <param name="messageType">Object that should be added to the data store or update existing data.</param>
        /// <returns>Adds a new item to the data store.</returns>
        public CmsMessageTypeData Add(CmsMessageTypeData messageType)
        {
            // Add, Update and Delete clear no cache entry, so earlier cached reads stand until
            // they expire.
            return this.Service.Add(messageType);
        }

        /// <summary>
        /// Updates the given item in the data store.
        /// </summary>
        /// <param name="messageType">Object that should be update in the data store.</param>
        /// <returns>Updates an item in the data store.</returns>
        public CmsMessageTypeData Update(CmsMessageTypeData messageType)
        {
            return this.Service.Update(messageType);
        }

        public void Delete(long id)
        {
            this.Service.Delete(id);
        }

        #endregion

        #region Getters

        public CmsMessageTypeData GetItem(long id)
        {
            var key = this.GetCacheKey(id);

            // fetch from cache
            var item = this[key] as CmsMessageTypeData;

            // if no item found in the cache, fetch from web service and cache the result
            if (item is null)
            {
                item = this.Service.GetItem(id);

                this.CacheItem(key, item);
            }

            return item;
        }

        public List<CmsMessageTypeData> GetList(CmsMessageTypeCriteria criteria)
        {
            var cacheKey = this.GetCacheKey(criteria);

            // fetch from cache
            var list = this.GetCachedList<CmsMessageTypeData>(cacheKey);

            var totalRecordsCachekey = this.GetPagingInfoTotalRecordsCacheKey(criteria);

            // if no items found in the cache, fetch from web service and cache the result
            if (list is null)
            {
                list = this.Service.GetList(criteria);

                this.CacheList<CmsMessageTypeData>(list, cacheKey, this.KeyPrefix);

                // Only a positive total is cached. On a later hit it can only raise the caller's
                // TotalRecords.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    this.CacheItem(totalRecordsCachekey, criteria.PagingInfo);
                }
            }
            else
            {
                var cachedPagingInfo = this.GetCachedPagingInfo(totalRecordsCachekey);

                if (!(cachedPagingInfo is null) && cachedPagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = cachedPagingInfo.TotalRecords;
                }
            }

            return list;
        }

        /// <summary>
        /// The ref is not reassigned. Paging totals reach the caller through the same criteria
        /// object.
        /// </summary>
        List<CmsMessageTypeData> ICmsMessageType.GetListRef(ref CmsMessageTypeCriteria criteria)
        {
            return this.GetList(criteria);
        }

        public List<string> GetTokenList(long messageTypeId)
        {
            // The ":tokenList" suffix keeps this entry apart from the GetItem entry for the same
            // id.
            var key = this.GetCacheKey(messageTypeId) + ":tokenList";

            // fetch from cache
            var item = this[key] as List<string>;

            // if no item found in the cache, fetch from web service and cache the result
            if (item is null)
            {
                item = this.Service.GetTokenList(messageTypeId);

                this.CacheItem(key, item);
            }

            // A copy is returned so callers that change the list do not change the cached one.
            return new List<string>(item);
        }
		#endregion
	}
}
