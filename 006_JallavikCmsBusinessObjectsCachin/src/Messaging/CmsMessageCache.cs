namespace Jallavik.Cms.BusinessObjects.Caching.Messaging
{
    using System.Collections.Generic;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Messaging;

    /// <summary>
    /// This class handles and manages cache data related to BusinessObjects.Caching.Messaging.CmsMessageCache.
    ///
    /// This class is left unsealed to accomodate Jallavik.Cms.Browsing.API.Content.Caching.Messaging.CmsMessageCache partner class
    /// </summary>
    public class CmsMessageCache : CacheService<ICmsMessage>, ICmsMessage
    {
        public CmsMessageCache()
        {
        }

        public CmsMessageCache(int cacheSeconds)
			: base(cacheSeconds)
		{
        }

        public CmsMessageCache(int cacheSeconds, int expirationType)
			: base(cacheSeconds, expirationType)
		{
		}

        protected override string KeyPrefix
		{
			get
			{
				return "cmsMessage:";
			}
		}

        /// <summary>
        /// Add, Update and Delete go straight to the service and clear no cache entry, so earlier
        /// cached reads stand until they expire.
        /// </summary>
        public CmsMessageData Add(CmsMessageData message)
        {
            return this.Service.Add(message);
        }

        public CmsMessageData Update(CmsMessageData message)
        {
            return this.Service.Update(message);
        }

        public void Delete(long id)
        {
            this.Service.Delete(id);
        }

        public CmsMessageData GetItem(long id)
        {
            var key = this.GetCacheKey(id);

            // fetch from cache
            var item = this[key] as CmsMessageData;

            // if no item found in the cache, fetch from web service and cache the result
            if (item is null)
            {
                item = this.Service.GetItem(id);

                this.CacheItem(key, item);
            }

            return item;
        }

        public CmsMessageDataCollection GetItemCollection(long id)
        {
            // The suffix keeps the collection apart from the single item cached under the same id.
            var cacheKey = this.GetCacheKey(id) + ":cmsMessageDataCollection";

            // fetch from cache
            var item = this[cacheKey] as CmsMessageDataCollection;

            // if no item found in the cache, fetch from web service and cache the result
            if (item is null)
            {
                item = this.Service.GetItemCollection(id);

                this.CacheItem(cacheKey, item);
            }

            return item;
        }

        public CmsMessageDataCollection GetDefaultItemByType(long messageTypeId)
        {
            // Example: messageTypeId 7 gives
            // "cmsMessage::cmsMessageDataCollection:messageTypeId:7". The prefix already ends in a
            // colon, hence the double colon.
            var cacheKey = this.KeyPrefix + ":cmsMessageDataCollection:messageTypeId:" + messageTypeId;

            // fetch from cache
            var item = this[cacheKey] as CmsMessageDataCollection;

            // if no item found in the cache, fetch from web service and cache the result
            if (item is null)
            {
                item = this.Service.GetDefaultItemByType(messageTypeId);

                this.CacheItem(cacheKey, item);
            }

            return item;
        }

        public CmsMessageDataCollection GetDefaultItemByType(long messageTypeId, long siteId)
        {
            // Example: type 7 on site 3 gives
            // "cmsMessage::cmsMessageDataCollection:messageTypeId:7siteId:3", so it never shares a
            // key with the one-argument overload.
            var cacheKey = this.KeyPrefix + ":cmsMessageDataCollection:messageTypeId:" + messageTypeId + "siteId:" + siteId;

            // fetch from cache
            var item = this[cacheKey] as CmsMessageDataCollection;

            // if no item found in the cache, fetch from web service and cache the result
            if (item is null)
            {
                item = this.Service.GetDefaultItemByType(messageTypeId, siteId);

                this.CacheItem(cacheKey, item);
            }

            return item;
        }

        public List<CmsMessageData> GetList(Criteria<CmsMessageProperty> criteria)
        {
            var cacheKey = this.GetCacheKey(criteria);

            // fetch from cache
            var list = this.GetCachedList<CmsMessageData>(cacheKey);

            var totalRecordsCachekey = this.GetPagingInfoTotalRecordsCacheKey(criteria);

            // if no items found in the cache, fetch from web service and cache the result
            if (list is null)
            {
                list = this.Service.GetList(criteria);

                this.CacheList<CmsMessageData>(list, cacheKey, this.KeyPrefix);

                // Only a positive total is cached. It is read from the criteria after the service
                // call.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    this.CacheItem(totalRecordsCachekey, criteria.PagingInfo);
                }
            }
            else
            {
                var cachedPagingInfo = this.GetCachedPagingInfo(totalRecordsCachekey);

                // On a hit the caller's TotalRecords can only be raised to the cached total, never
                // lowered.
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
        List<CmsMessageData> ICmsMessage.GetListRef(ref Criteria<CmsMessageProperty> criteria)
        {
            return this.GetList(criteria);
        }
    }
}
