using System;
using System.Collections.Generic;
using System.ComponentModel;
using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;
using Jallavik.Cms.Notifications;
using static Jallavik.Cms.ObjectFactory;

namespace Jallavik.Cms.Framework.Notifications
{
    /// <summary>
    /// Obsolete wrapper around INotificationPublishPreference with no added logic.
    /// </summary>
    [Obsolete("Use Jallavik.Cms.Framework.Settings.Notifications.NotificationPublishPreferenceManager")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class NotificationPublishPreference : CmsApi<NotificationPublishPreference>
    {
        #region Properties
        /// <summary>
        /// Stays null until GetInstance is first read.
        /// </summary>
        private INotificationPublishPreference _NotificationPublishPreference = null;
        /// <summary>
        /// Despite its name, this is a cached property, not a factory: it returns the same instance
        /// on every read after the first.
        /// </summary>
        private INotificationPublishPreference GetInstance
        {
            get
            {
                if (_NotificationPublishPreference == null)
                {
                    // Built once from the current RequestInformation.
                    _NotificationPublishPreference = ObjectFactory.GetNotificationPublishPreference(RequestInformation);
                }
                return _NotificationPublishPreference;
            }
        }
        #endregion

        #region Contructors

        public NotificationPublishPreference() : base() { }

        public NotificationPublishPreference(ApiAccessMode mode) : base(mode) { }

        #endregion

        #region Methods
        /// <summary>
        /// Gets a list of activity types that the user is allowed to publish.
        /// </summary>
        public List<NotificationPublishPreferenceData> GetList(long userId)
        {
            return GetInstance.GetList(userId);
        }

        /// <summary>
        /// Adds notification publish preference for the specified user and activity types.
        /// </summary>
        public void Add(long userId, List<long> ActivityTypeIdList)
        {
            // The id list is forwarded as given; duplicates and empty lists are left to the
            // service to handle.
            GetInstance.Add(userId, ActivityTypeIdList);
        }

        /// <summary>
        /// Gets whether or not the user is allowed to publish to the activity type.
        /// </summary>
        public bool AllowPublication(long userId, long activityTypeId)
        {
            // The answer comes straight from the service; this class caches no result.
            return GetInstance.AllowPublication(userId, activityTypeId);
        }

        /// <summary>
        /// Gets the default list of allowed notification publish preferences
        /// </summary>
        public List<NotificationPublishPreferenceData> GetDefaultList()
        {
            return GetInstance.GetDefaultList();
        }

        /// <summary>
        /// Updates the default list of notification publish preferences
        /// </summary>
        public void UpdateDefaultPreferences(List<long> ActivityTypeIdList)
        {
            // This changes the default list only, not any one user's preferences.
            GetInstance.UpdateDefaultPreferences(ActivityTypeIdList);
        }
        #endregion
    }
}
