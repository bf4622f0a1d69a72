using System;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using System.ServiceModel;

namespace Jallavik.Cms.Notifications
{
    /// <summary>
    /// Interface for the NotificationPublishPreference Business Logic Layer.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(NotificationPublishPreferenceData))]
    [ServiceKnownType(typeof(Collection))]
    public interface INotificationPublishPreference : ICmsObject
    {
        /// <summary>
        /// Gets the notification publish preference list.
        /// </summary>
        /// <param name="userId">The user id.</param>
        /// <returns>A list of users notification publish preference</returns>
        [OperationContract(Action = "GetList")]
        List<NotificationPublishPreferenceData> GetList(long userId);

        /// <summary>
        /// Adds the specified user id.
        /// </summary>
        /// <param name="userId">The user id.</param>
        /// <param name="ActivityTypeIdList">The activity type id list.</param>
        [OperationContract(Action = "Add")]
        void Add(long userId, List<long> ActivityTypeIdList);

        /// <summary>
        /// Allows the publication.
        /// </summary>
        /// <param name="userId">The user id.</param>
        /// <param name="activityTypeId">The activity type id.</param>
        /// <returns>true if the activityType passed is being published to the user, false if not</returns>
        [OperationContract(Action = "AllowPublication")]
        bool AllowPublication(long userId, long activityTypeId);

        /// <summary>
        /// Gets the default list of NotificationPublishPreference.
        /// </summary>
        /// <returns>A list of NotificationPublishPreference</returns>
        [OperationContract(Action = "GetDefaultList")]
        List<NotificationPublishPreferenceData> GetDefaultList();

        /// <summary>
        /// Updates the default preferences.
        /// </summary>
        /// <param name="ActivityTypeIdList">The activity type id list.</param>
        [OperationContract(Action = "UpdateDefaultPreferences")]
        void UpdateDefaultPreferences(List<long> ActivityTypeIdList);
    }
}
