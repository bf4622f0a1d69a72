/*
 * Derives from CacheService but stores nothing. Every method passes its arguments to the
 * INotificationPreference in Service and returns the result, so each call reaches the service.
 * Reads such as GetItem, GetList, the default list and the per-activity user notification list are
 * therefore as current as Service makes them. Writes need no cache invalidation in this class.
 */
using System.Collections.Generic;
using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;
using Jallavik.Cms.Notifications;
using Jallavik.Cms.Caching;

namespace Jallavik.Cms.BusinessObjects.Caching.Notifications
{
    public class NotificationPreferenceCache: CacheService<INotificationPreference>, INotificationPreference
    {
        public NotificationPreferenceCache()
            : base() { }

        public NotificationPreferenceCache(int cacheSeconds)
            : base(cacheSeconds) { }

        public NotificationPreferenceCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType) { }

        protected override string KeyPrefix
        {
            get { return "notificationPreference:"; }
        }

        public NotificationPreferenceData Add(NotificationPreferenceData preferenceData)
        {
            return this.Service.Add(preferenceData);
        }

        public NotificationPreferenceData Update(NotificationPreferenceData preferenceData)
        {
            return this.Service.Update(preferenceData);
        }

        public void Delete(long id)
        {
            this.Service.Delete(id);
        }

        public NotificationPreferenceData GetItem(long id)
        {
            return this.Service.GetItem(id);
        }

        public List<NotificationPreferenceData> GetList(Criteria<NotificationPreferenceProperty> criteria)
        {
            return this.Service.GetList(criteria);
        }

        /// <summary>
        /// Hands the NotificationPreferenceCriteria to GetList, which takes
        /// Criteria&lt;NotificationPreferenceProperty&gt;. The ref variable is never reassigned.
        /// </summary>
        List<NotificationPreferenceData> INotificationPreference.GetListRef(ref NotificationPreferenceCriteria criteria)
        {
            return GetList(criteria);
        }

        public List<NotificationPreferenceData> GetDefaultPreferenceList(Criteria<NotificationPreferenceProperty> criteria)
        {
            return this.Service.GetDefaultPreferenceList(criteria);
        }

        public List<UserNotificationData> GetUserNotificationListForActivity(ActivityData activity, Jallavik.Cms.PagingInfo paging)
        {
            return this.Service.GetUserNotificationListForActivity(activity, paging);
        }

        /// <summary>
        /// Forwards the whole list in one call, and no per-item work happens here.
        /// </summary>
        public void SaveUserPreferences(List<NotificationPreferenceData> preferenceList)
        {
            this.Service.SaveUserPreferences(preferenceList);
        }
    }
}
