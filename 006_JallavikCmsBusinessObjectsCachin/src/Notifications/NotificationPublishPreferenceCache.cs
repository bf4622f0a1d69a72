/*
 * Forwards every INotificationPublishPreference call to the service held in Service and caches
 * nothing. Per-user lists, Add, the AllowPublication check, the default list and the default
 * update all reach the service on each call. The constructors pass cacheSeconds and expirationType
 * to the base unchanged.
 */
using System.Collections.Generic;
using Jallavik.Cms.Notifications;
using Jallavik.Cms.Caching;


namespace Jallavik.Cms.BusinessObjects.Caching.Notifications
{
    public class NotificationPublishPreferenceCache: CacheService<INotificationPublishPreference>, INotificationPublishPreference
    {
        #region Constructors
        public NotificationPublishPreferenceCache()
            : base() {}

        public NotificationPublishPreferenceCache(int cacheSeconds)
            : base(cacheSeconds) { }

        public NotificationPublishPreferenceCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType) { }

        protected override string KeyPrefix
        {
            get { return "notificationpublishpreference:"; }
        }
        #endregion

        #region INotificationPublishPreference Members

        public List<NotificationPublishPreferenceData> GetList(long userId)
        {
            return this.Service.GetList(userId);
        }

        public void Add(long userId, List<long> ActivityTypeIdList)
        {
            this.Service.Add(userId, ActivityTypeIdList);
        }

        /// <summary>
        /// Answered by Service each time, so a change made through Add or UpdateDefaultPreferences
        /// is seen on the next call.
        /// </summary>
        public bool AllowPublication(long userId, long activityTypeId)
        {
            return this.Service.AllowPublication(userId, activityTypeId);
        }
        #endregion

        #region INotificationPublishPreference Default Methods
        public List<NotificationPublishPreferenceData> GetDefaultList()
        {
            return this.Service.GetDefaultList();
        }

        public void UpdateDefaultPreferences(List<long> ActivityTypeIdList)
        {
            this.Service.UpdateDefaultPreferences(ActivityTypeIdList);
        }
        #endregion
    }
}
