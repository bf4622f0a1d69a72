using System.Collections.Generic;

using Jallavik.Cms.Common;
using Jallavik.Cms.Interfaces.Context;
using static Jallavik.Cms.ObjectFactory;
using Jallavik.Cms.Notifications;

namespace Jallavik.Cms.BusinessObjects.Caching.Notifications
{
    /// <summary>
    /// Caches notification settings by id and lists by criteria under the
    /// "userNotificationSetting:" prefix. Add, Update, Delete and code verification go to the data
    /// service; Update and Delete also drop the cached setting.
    /// </summary>
    public class UserNotificationSettingCache : CacheService<IUserNotificationSetting>, IUserNotificationSetting
    {
        #region Constructor

        public UserNotificationSettingCache()
        {
        }

        public UserNotificationSettingCache(int cacheSeconds) : base(cacheSeconds)
        {
        }

        public UserNotificationSettingCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType)
        {
        }

        #endregion

        #region Helpers

        protected override string KeyPrefix
        {
            get { return "userNotificationSetting:"; }
        }

        #endregion

        #region IUserNotificationSetting Members

        public UserNotificationSettingData Add(UserNotificationSettingData userSettingData)
        {
            return Service.Add(userSettingData);
        }

        public void Delete(long id)
        {
            Service.Delete(id);
            // Drops the entry GetItem reads and the one a cached list holds.
            InvalidateCacheSegment(GetCacheKey(id));
            InvalidateCacheSegment(KeyPrefix + id);
        }

        public UserNotificationSettingData GetItem(long id)
        {
            var cacheKey = GetCacheKey(id);
            var item = this[cacheKey] as UserNotificationSettingData;

            if (null == item)
            {
                item = Service.GetItem(id);
                CacheItem(cacheKey, item);
            }
            return item;
        }

        public List<UserNotificationSettingData> GetList(Criteria<UserNotificationSettingProperty> criteria)
        {
            var cacheKeyList = GetCacheKey(criteria);
            var userNotificationSettings = GetCachedList<UserNotificationSettingData>(cacheKeyList);

            var pagingInfoTotalRecordsCacheKey = GetPagingInfoTotalRecordsCacheKey(criteria);

            if (null == userNotificationSettings)
            {
                userNotificationSettings = Service.GetList(criteria);
                CacheList(userNotificationSettings, cacheKeyList, KeyPrefix);

                // Only a positive total is cached, so an empty or uncounted result stores no
                // paging info.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(pagingInfoTotalRecordsCacheKey, criteria.PagingInfo);
                }
            }
            else
            {
                // NOTE: Since we share totals with the user cache service, total records may be off if we're caching a 
                // small subset of records. 
                var pagingInfo = GetCachedPagingInfo(pagingInfoTotalRecordsCacheKey);

                // A cache hit skips the service, so the caller's TotalRecords is raised to the
                // cached total and never lowered. Cached 30 with caller 0 gives 30.
                if ((null != pagingInfo) && (pagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords))
                {
                    criteria.PagingInfo.TotalRecords = pagingInfo.TotalRecords;
                }
            }

            return userNotificationSettings;
        }

        // Override the BaseService implementation to return List of T
        List<UserNotificationSettingData> IUserNotificationSetting.GetListRef(ref UserNotificationSettingCriteria criteria)
        {
            // Sends ref callers through GetList so they get the same cached lists and totals.
            return GetList(criteria);
        }

        public UserNotificationSettingData Update(UserNotificationSettingData userSettingData)
        {
            var updated = Service.Update(userSettingData);
            // Drops the entry GetItem reads and the one a cached list holds.
            InvalidateCacheSegment(GetCacheKey(userSettingData.Id));
            InvalidateCacheSegment(KeyPrefix + userSettingData.Id);
            return updated;
        }

        public bool VerifyValidationCode(long userSettingId, string verificationCode)
        {
            // Verification always calls the service and its result is never cached, so each check
            // sees the stored code.
            return Service.VerifyValidationCode(userSettingId, verificationCode);
        }
        #endregion
    }
}
