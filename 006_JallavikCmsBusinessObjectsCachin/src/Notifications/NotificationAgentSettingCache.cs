/*
 * Caches notification agent settings read from the INotificationAgentSetting held in Service.
 * GetItem and the criteria GetList are read-through: a miss calls Service and stores the result. A
 * list fill also stores the paging info under a separate key when the service reports a positive
 * total. Add, Update and Delete, the agent lookup and the registered agent list go to Service on
 * every call and use no cache key here.
 */
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Notifications;
using Jallavik.Cms.Caching;

namespace Jallavik.Cms.BusinessObjects.Caching.Notifications
{
    public class NotificationAgentSettingCache: CacheService<INotificationAgentSetting>, INotificationAgentSetting
    {
        public NotificationAgentSettingCache()
            :base() {}

        public NotificationAgentSettingCache(int cacheSeconds)
            : base(cacheSeconds) { }

        public NotificationAgentSettingCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType) { }

        protected override string KeyPrefix
        {
            get { return "notificationAgentSetting:"; }
        }

        public NotificationAgentData Add(NotificationAgentData agentData)
        {
            return this.Service.Add(agentData);
        }

        public void Delete(long id)
        {
            this.Service.Delete(id);
        }

        public NotificationAgentData GetItem(long id)
        {
            // Read-through by id. A null result from the lookup, or a value of another type, sends
            // the request to Service, and the result is stored under the same key.
            string key = GetCacheKey(id);
            var cachedItem = this[key] as NotificationAgentData;

            if (cachedItem == null)
            {
                cachedItem = this.Service.GetItem(id);
                CacheItem(key, cachedItem);
            }

            return cachedItem;
        }

        public List<NotificationAgentData> GetList(Criteria<NotificationAgentProperty> criteria)
        {
            string key = this.GetCacheKey(criteria);
            var cachedItems = this.GetCachedList<NotificationAgentData>(key);
            // This key holds the PagingInfo of the first fetch. A later cache hit has no total
            // otherwise.
            string totalRecordsKey = this.GetPagingInfoTotalRecordsCacheKey(criteria);

            if (cachedItems == null)
            {
                // The same criteria object goes to Service, which leaves its total in
                // criteria.PagingInfo. Zero or less is not stored.
                cachedItems = this.Service.GetList(criteria);
                this.CacheList(cachedItems, key, KeyPrefix);

                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    this.CacheItem(totalRecordsKey, criteria.PagingInfo);
                }
            }
            else
            {
                // Example: the caller asks with TotalRecords 0 and the cached info has 8, so the
                // caller's criteria ends with 8. The cached total never lowers a larger caller
                // value.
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
        /// The ref variable is not reassigned. The criteria object itself carries any total update
        /// back.
        /// </summary>
        List<NotificationAgentData> INotificationAgentSetting.GetListRef(ref Criteria<NotificationAgentProperty> criteria)
        {
            return this.GetList(criteria);
        }

        public NotificationAgentData Update(NotificationAgentData agentData)
        {
            return this.Service.Update(agentData);
        }

        /// <summary>
        /// GetAgent and GetRegisteredAgentList are forwarded on each call, and nothing they return
        /// is stored here.
        /// </summary>
        public NotificationAgent GetAgent(long id)
        {
            return this.Service.GetAgent(id);
        }

        public List<NotificationAgent> GetRegisteredAgentList()
        {
            return this.Service.GetRegisteredAgentList();
        }
    }
}
