/*
 * Wraps the IMicroMessage service held in Service and caches only two reads: single messages by id
 * and lists by criteria. Each is filled from Service on a miss and then stored. The user,
 * timeline, colleague, reply and search lists, the spam check, the full-text check and Add reach
 * Service on every call, and their results are not stored here. Criteria lists keep their record
 * total under a separate key, so a cache hit can restore the caller's total.
 */
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Community;
using Jallavik.Cms.Caching;

namespace Jallavik.Cms.BusinessObjects.Caching.Community
{
    public class MicroMessaggingCache : CacheService <IMicroMessage>, IMicroMessage
    {
        public MicroMessaggingCache()
            : base() { }

        public MicroMessaggingCache(int cacheSeconds)
            : base(cacheSeconds) { }

        public MicroMessaggingCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType) { }
        
        public List<MicroMessageData> GetList(Criteria<MicroMessageProperty> criteria)
        {

            // Both keys are computed before the lookup because the total key is needed on either
            // branch.
            string key = this.GetCacheKey(criteria);
            var cachedItems = this.GetCachedList<MicroMessageData>(key);
            string totalRecordsKey = this.GetPagingInfoTotalRecordsCacheKey(criteria);

            if (cachedItems == null)
            {
                // The criteria passed in is the one Service fills, so after this call its
                // PagingInfo holds the service's total. A total of zero or less is not stored.
                cachedItems = this.Service.GetList(criteria);
                this.CacheList(cachedItems, key, KeyPrefix);

                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    this.CacheItem(totalRecordsKey, criteria.PagingInfo);
                }
            }
            else
            {
                // Example: the caller has TotalRecords 10 and the cached value is 40, so the
                // caller's criteria ends with 40. A cached 5 would leave it at 10.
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
        /// The ref variable is never reassigned. Any paging change reaches the caller through the
        /// same criteria object.
        /// </summary>
        List<MicroMessageData> IMicroMessage.GetListRef(ref Criteria<MicroMessageProperty> criteria)
        {

            return this.GetList(criteria);

        }

        /// <summary>
        /// These paged lists are not cached in this class. Each call goes to Service with the
        /// caller's paging and user id.
        /// </summary>
        public List<MicroMessageData> GetUserMessageList(Jallavik.Cms.PagingInfo paging, long userID)
        {
            return Service.GetUserMessageList(paging, userID);
        }

        public List<MicroMessageData> GetTimeLineMessageList(Jallavik.Cms.PagingInfo paging, long callerUserID)
        {
            return Service.GetTimeLineMessageList(paging, callerUserID);
        }

        public List<MicroMessageData> GetColleagueMessageList(Jallavik.Cms.PagingInfo paging, long callerUserID)
        {
            return Service.GetColleagueMessageList(paging, callerUserID);
        }

        public MicroMessageData GetItem(long id)
        {
            // Read-through by id. On a miss, or when the value under the key is not a
            // MicroMessageData, Service is asked and its result is stored under the same key.
            string key = this.GetCacheKey(id);
            var cachedItem = this[key] as MicroMessageData;

            if (cachedItem == null)
            {
                cachedItem = this.Service.GetItem(id);
                this.CacheItem(key, cachedItem);
            }

            return cachedItem;
        }

        public MicroMessageData Add(MicroMessageData data)
        {
            return Service.Add(data);
        }

        public void Delete(long Id)
        {
            
        }

        public List<MicroMessageData> GetReplyList(long parentMessageId)
        {
            return Service.GetReplyList(parentMessageId);
        }

        public void AddReply(long parentMessageId, string messageText)
        {
            
        }

        public bool IsSpam(EkEnumeration.MicroMessageSpamControlType spamControlType, int SpamTimeSpan, MicroMessageData data)
        {
            return Service.IsSpam(spamControlType, SpamTimeSpan, data);
        }

        public List<MicroMessageData> GetSearchList(Jallavik.Cms.PagingInfo paging, string searchText)
        {
            return Service.GetSearchList(paging, searchText);
        }
        public bool IsFullTextSearchInstalled()
        {
            return Service.IsFullTextSearchInstalled();
        }

        protected override string KeyPrefix
        {
            get { return "microMessage:"; }
        }
    }
}
