/*
 * Puts a read-through cache in front of the IMessageBoardManager held in Service. Single boards,
 * criteria lists, reply lists and unapproved lists are looked up by key first. They are fetched
 * from Service only on a miss, and the result is then stored. Add, Update, the Delete overloads,
 * Approve and the admin check forward straight to Service and use no cache key in this class. For
 * criteria lists, the paging total is stored under its own key, so a cache hit can still give the
 * caller a record count.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Community;
using Jallavik.Cms.Caching;

namespace Jallavik.Cms.BusinessObjects.Caching.Community
{
    public class MessageBoardCache : CacheService<IMessageBoardManager>, IMessageBoardManager
    {
        public MessageBoardCache()
        {
        }

        public MessageBoardCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        public MessageBoardCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        {
        }

        protected override string KeyPrefix
        {
            get { return "messageBoard:"; }
        }

        public MessageBoardData Add(MessageBoardData messageBoardData)
        {
            return this.Service.Add(messageBoardData);
        }

        public MessageBoardData Update(MessageBoardData messageBoardData)
        {
            return this.Service.Update(messageBoardData);
        }

        public void Delete(long id)
        {
            this.Service.Delete(id);
        }

        public void Delete(long objectId, Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType objectType)
        {
            this.Service.Delete(objectId, objectType);
        }

        public void Delete(List<long> ids)
        {
            this.Service.Delete(ids);
        }

        /// <summary>
        /// Read-through by id. A stored MessageBoardData is returned as is. A miss, or a value of
        /// another type under the key, goes to Service, and the result is stored under the same
        /// key.
        /// </summary>
        public MessageBoardData GetItem(long id)
        {
            string key = GetCacheKey(id);
            var cachedWorkareaData = this[key] as MessageBoardData;

            if (cachedWorkareaData == null)
            {
                cachedWorkareaData = this.Service.GetItem(id );
                CacheItem(key, cachedWorkareaData);
            }

            return cachedWorkareaData;
        }

		public List<MessageBoardData> GetList(MessageBoardCriteria criteria)
		{
			// The key is built from the criteria viewed as Criteria<MessageboardProperty>. The
			// record total gets a second key because a cached list carries no count of its own.
			string key = this.GetCacheKey(criteria as Jallavik.Cms.Common.Criteria<Jallavik.Cms.Common.MessageboardProperty>);
			var cachedItems = this.GetCachedList<MessageBoardData>(key);
			string totalRecordsKey = this.GetPagingInfoTotalRecordsCacheKey(criteria as Jallavik.Cms.Common.Criteria<Jallavik.Cms.Common.MessageboardProperty>);

			if (cachedItems == null)
			{
				// Service receives the same criteria object, so afterwards its PagingInfo holds
				// the total the service reports. Only a positive total is stored.
				cachedItems = this.Service.GetList(criteria);
				this.CacheList(cachedItems, key, KeyPrefix);

				if (criteria.PagingInfo.TotalRecords > 0)
				{
					this.CacheItem(totalRecordsKey, criteria.PagingInfo);
				}
			}
			else
			{
				// Example: the caller sends TotalRecords 0 and the cached paging info holds 57, so
				// the caller's criteria ends with 57. A cached 5 against a caller's 20 leaves 20,
				// because the cached total only ever raises the value.
				var cachedInfo = this.GetCachedPagingInfo(totalRecordsKey);

				// If for some reason the total records is greater
				// in the cached paging info than in the paging info 
				// sent in the criteria, then update the record with
				// the cached records value.
				if (cachedInfo != null &&
					cachedInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
				{
					criteria.PagingInfo.TotalRecords = cachedInfo.TotalRecords;
				}
			}

			return cachedItems;
		}

        /// <summary>
        /// The ref variable is never reassigned. The caller sees the paging change only through the
        /// shared criteria object.
        /// </summary>
        List<MessageBoardData> IMessageBoardManager.GetListRef(ref MessageBoardCriteria criteria)
        {
            return this.GetList(criteria);
        }

        public void Approve(long id)
        {
            this.Service.Approve(id);
        }

        public void Approve(List<long> ids)
        {
            this.Service.Approve(ids);
        }

        public List<MessageBoardData> GetReplyList(long id)
        {
            // Board 7 gives the key "messageBoard::replies:7". There are two colons because the
            // prefix already ends in one.
            string key = KeyPrefix + ":replies:" + id.ToString();
            var cachedItems = GetCachedList<MessageBoardData>(key);

            if (cachedItems == null)
            {
                cachedItems = this.Service.GetReplyList(id);
                this.CacheList(cachedItems, key, KeyPrefix);
            }

            return cachedItems;
        }

        public List<MessageBoardData> GetUnapprovedList(Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType objectType, long objectId, Jallavik.Cms.PagingInfo paging)
        {
            // Every paging field goes into the key, TotalRecords included. The same page asked for
            // with a different total is therefore stored as a separate entry.
            string key = this.KeyPrefix + this.GetPagingInfoKeys(paging) + ":objectId:" + objectId + "objectType:" + System.Convert.ToInt32(objectType);
            var cachedItems = this.GetCachedList<MessageBoardData>(key);

            if (cachedItems == null)
            {
                cachedItems = this.Service.GetUnapprovedList(objectType, objectId, paging);
                this.CacheList(cachedItems, key, KeyPrefix);
            }

            return cachedItems;
        }

        public bool IsUserMessageBoardAdmin(long objectId, Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType objectType, long userId)
        {
            return this.Service.IsUserMessageBoardAdmin(objectId, objectType, userId);
        }

        /// <summary>
        /// Joins all six paging fields in a fixed order. For example:
        /// ":StartRow:1:EndRow:10:CurrentPage:1:RecordsPerPage:10:TotalPages:3:TotalRecords:25".
        /// </summary>
        private string GetPagingInfoKeys(Jallavik.Cms.PagingInfo pagingInfo)
        {
            return ":StartRow:" + pagingInfo.StartRow
                    + ":EndRow:" + pagingInfo.EndRow
                    + ":CurrentPage:" + pagingInfo.CurrentPage
                    + ":RecordsPerPage:" + pagingInfo.RecordsPerPage
                    + ":TotalPages:" + pagingInfo.TotalPages
                    + ":TotalRecords:" + pagingInfo.TotalRecords;
        }
    }
}
