using System.Collections.Generic;
using System.Configuration;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Framework;
using Jallavik.Cms.Notifications.DataIO;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Notifications
{
    /// <summary>
    /// Methods to manage NotificationPreferenceSetting
    /// </summary>
    public class NotificationPublishPreference : INotificationPublishPreference, ICmsObject
    {
        #region constructors
        /// <summary>
        /// The default constructor pulls request information from the current request provider.
        /// </summary>
        public NotificationPublishPreference()
        {
            _requestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
        }
        public NotificationPublishPreference(EkRequestInformation requestInformation)
        {
            _requestInformation = requestInformation;
        }
        #endregion

        #region Data Members

        private EkRequestInformation _requestInformation;
        private NotificationPreferenceDal _NotificationPreferenceDal;

        #endregion

        #region Public Methods

        /// <summary>
        /// Returns a list of Notifications
        /// </summary>
        /// <param name="userId">The user for which to get the notification publish preferences.</param>
        /// <returns>A list of notifications for the specified user.</returns>
        public List<NotificationPublishPreferenceData> GetList(long userId)
        {
            return NotificationPreferenceDalInstance.GetNotificationPublishPreferenceList(userId);
        }

        /// <summary>
        /// Returns a list of the default Notifications
        /// </summary>
        /// <returns>A list of the default Notifications.</returns>
        public List<NotificationPublishPreferenceData> GetDefaultList()
        {
            return NotificationPreferenceDalInstance.GetDefaultNotificationPublishPreferenceList();
        }

        /// <summary>
        /// Add a NotificationPreference Setting
        /// </summary>
        /// <param name="userId">The user to publish for.</param>
        /// <param name="ActivityTypeIdList">A list of activity type IDs for which to allow publishing.</param>
        public void Add(long userId, List<long> ActivityTypeIdList)
        {
            // The given list of activity type ids is handed to the data layer as the user's full
            // set of publish permissions.
            NotificationPreferenceDalInstance.SetNotificationPublishPreferenceList(userId, ActivityTypeIdList);
        }

        /// <summary>
        /// Update the default NotificationPreference Settings
        /// </summary>
        /// <param name="ActivityTypeIdList">A list of activity type IDs for which to allow publishing.</param>
        public void UpdateDefaultPreferences(List<long> ActivityTypeIdList)
        {
            // Sets the default list that applies where a user has no setting of their own.
            NotificationPreferenceDalInstance.SetDefaultNotificationPublishPrefenceList(ActivityTypeIdList);
        }

        /// <summary>
        /// Check to see whether a user is allowed to publish for the given activity type.
        /// </summary>
        /// <param name="userId">The user ID for which to check.</param>
        /// <param name="activityTypeId">The ID of the activity type for which to check.</param>
        /// <returns>Whether the user is allowed to publish for the given activity type.</returns>
        public bool AllowPublication(long userId, long activityTypeId)
        {
            return NotificationPreferenceDalInstance.AllowPublication(userId, activityTypeId);
        }

        #endregion

        /// <summary>
        /// Unlike the other classes, this getter does not check for null request information before
        /// creating the data access object.
        /// </summary>
        private NotificationPreferenceDal NotificationPreferenceDalInstance
        {
            get
            {
                if (_NotificationPreferenceDal == null)
                {
                    _NotificationPreferenceDal = new NotificationPreferenceDal(_requestInformation);
                }
                return _NotificationPreferenceDal;
            }
        }

        public EkRequestInformation RequestInformation
        {
            get
            {
                return _requestInformation;
            }
            set
            {
                _requestInformation = value;
            }
        }
    }
}
