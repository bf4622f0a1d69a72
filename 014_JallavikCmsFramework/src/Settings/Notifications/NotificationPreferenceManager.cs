/*
 * Manages notification preference records through an INotificationPreference service that is
 * created from ObjectFactory with this manager's RequestInformation on first access and cached for
 * later calls. Besides single-record add, update, delete and get, it forwards bulk saving of a
 * user's preference list, criteria queries for both stored and default preferences, and a paged
 * lookup of user notifications for an activity. No method catches exceptions.
 */
using System.Collections.Generic;
using Jallavik.Cms.Activity;

using Jallavik.Cms.Notifications;
using Jallavik.Cms.Common;
using System.Web.Services;
using System.Web;

namespace Jallavik.Cms.Framework.Settings.Notifications
{
    public class NotificationPreferenceManager : CmsApi<NotificationPreferenceManager>
    {
        #region Constructors

        public NotificationPreferenceManager()
        {
        }

        public NotificationPreferenceManager(ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Properties

        protected INotificationPreference NotificationPreferenceService
        {
            get
            {
                // The factory is invoked only while the field is null; afterwards, the cached
                // service is returned.
                return _notificationPreferenceService ?? (_notificationPreferenceService = Jallavik.Cms.ObjectFactory.GetNotificationPreference(this.RequestInformation));
            }
        }

        private INotificationPreference _notificationPreferenceService;
        #endregion


        public NotificationPreferenceData Add(NotificationPreferenceData preferenceData)
        {
            return NotificationPreferenceService.Add(preferenceData);
        }

        /// <summary>
        /// The whole list goes to the service in one call, and nothing is returned, so saved
        /// results must be read again with GetList.
        /// </summary>
        public void SaveUserPreferences(List<NotificationPreferenceData> preferenceList)
        {
            NotificationPreferenceService.SaveUserPreferences(preferenceList);
        }

        public NotificationPreferenceData Update(NotificationPreferenceData preferenceData)
        {
            return NotificationPreferenceService.Update(preferenceData);
        }

        public void Delete(long id)
        {
            NotificationPreferenceService.Delete(id);
        }

        public NotificationPreferenceData GetItem(long id)
        {
            return NotificationPreferenceService.GetItem(id);
        }

        public List<NotificationPreferenceData> GetList(NotificationPreferenceCriteria criteria)
        {
            return NotificationPreferenceService.GetList(criteria);
        }

        public List<NotificationPreferenceData> GetDefaultPreferenceList(NotificationPreferenceCriteria criteria)
        {
            return NotificationPreferenceService.GetDefaultPreferenceList(criteria);
        }

        public List<UserNotificationData> GetUserNotificationListForActivity(ActivityData activity, PagingInfo paging)
        {
            // The activity and paging information are passed through unchanged to the service.
            return NotificationPreferenceService.GetUserNotificationListForActivity(activity, paging);
        }
    }
}
