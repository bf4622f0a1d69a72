namespace Jallavik.Cms.BusinessObjects.Caching.Community
{
    using System.Collections.Generic;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Community;

    /// <summary>
    /// Caches a Private Message.
    /// </summary>
    public class PrivateMessageCache : CacheService<IPrivateMessageManager>, IPrivateMessageManager, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the PrivateMessageCache class.
        /// </summary>
        public PrivateMessageCache()
            : base()
        {
        }

        /// <summary>
        /// Initializes a new instance of the PrivateMessageCache class.
        /// </summary>
        /// <param name="cacheSeconds">The cache seconds.</param>
        public PrivateMessageCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        /// <summary>
        /// Initializes a new instance of the PrivateMessageCache class.
        /// </summary>
        /// <param name="cacheSeconds">The cache seconds.</param>
        /// <param name="expirationType">The expiration type.</param>
        public PrivateMessageCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        {
        }

        /// <summary>
        /// Gets the cache key prefix.
        /// </summary>
        protected override string KeyPrefix
        {
            get
            {
                // Private message keys use this prefix without the "Segment:Jallavik" root.
                return "privateMessage:";
            }
        }

        #region IPrivateMessageManager Members

        /// <summary>
        /// Send new Private Message.
        /// </summary>
        /// <param name="privateMessageData">The Private Message to send.</param>
        /// <returns>The private message that was sent.</returns>
        public PrivateMessageData Send(PrivateMessageData privateMessageData)
        {
            // Sending passes straight to the service and writes nothing to the cache.
            return this.Service.Send(privateMessageData);
        }

        /// <summary>
        /// Delete the Private Message.
        /// </summary>
        /// <param name="id">The Private Message id to delete.</param>
        public void Delete(long id)
        {
            this.Service.Delete(id);
        }

        /// <summary>
        /// Mark a message as read.
        /// </summary>
        /// <param name="messageId">The id of the Private Message to be marked.</param>
        public void MarkRead(long messageId)
        {
            this.Service.MarkRead(messageId);
        }

        /// <summary>
        /// Mark a message as unread.
        /// </summary>
        /// <param name="messageId">The id of the Private Message to be marked.</param>
        public void MarkUnread(long messageId)
        {
            this.Service.MarkUnread(messageId);
        }

        /// <summary>
        /// Gets an existing Private Message.
        /// </summary>
        /// <param name="id">ID of the Private Message to be retrieved</param>
        /// <returns>The Private Message with the given ID</returns>
        public PrivateMessageData GetItem(long id)
        {
            // The key is built from the message id alone.
            string key = this.GetCacheKey(id);
            PrivateMessageData cachedItem = this[key] as PrivateMessageData;

            if (cachedItem == null)
            {
                // The service result is cached with no segment keys.
                cachedItem = this.Service.GetItem(id);
                this.CacheItem(key, cachedItem);
            }

            return cachedItem;
        }

        /// <summary>
        /// Gets a collection of Private Messages.
        /// </summary>
        /// <param name="criteria">Used to get the Private Message.</param>
        /// <returns>Returns a collection of Private Messages</returns>
        public List<PrivateMessageData> GetList(PrivateMessageCriteria criteria)
        {
            // Each distinct criteria gets its own cached message list.
            string key = this.GetCacheKey(criteria);
            List<PrivateMessageData> cachedList = this.GetCachedList<PrivateMessageData>(key);
            string pagingInfoKey = this.GetPagingInfoTotalRecordsCacheKey(criteria);

            if (cachedList == null)
            {
                cachedList = this.Service.GetList(criteria);
                // The list is cached under this class's prefix with no extra dependency keys.
                this.CacheList(cachedList, key, this.KeyPrefix, null);
                // A paging total is stored only when it is above zero.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    this.CacheItem(pagingInfoKey, criteria.PagingInfo);
                }
            }
            else
            {
                PagingInfo cachedPagingInfo = this.GetCachedPagingInfo(pagingInfoKey);
                // On a cache hit the service did not fill in the total, so a larger cached total
                // is copied onto the caller's PagingInfo. It is never lowered.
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
        List<PrivateMessageData> IPrivateMessageManager.GetListRef(ref PrivateMessageCriteria criteria)
        {
            // The criteria are not reassigned. The total reaches the caller through
            // criteria.PagingInfo.
            return this.GetList(criteria);
        }
        #endregion
    }
}
