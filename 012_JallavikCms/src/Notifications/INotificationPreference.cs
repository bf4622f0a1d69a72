using System;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using System.ServiceModel;

namespace Jallavik.Cms.Notifications
{
    using Common;

    /// <summary>
    /// NotificationPreferenceProperty
    /// </summary>
    public enum NotificationPreferenceProperty
    {
        /// <summary>
        /// Criteria fields for notification preferences; each member's position gives its
        /// underlying value, so add new members only at the end.
        /// </summary>
        Id,
        UserId,
        ActivityTypeId,
        ObjectType,
        ObjectId,
        AgentId,
        ActivityActionType,
        ActionSource,
        /// <summary>
        /// ActionSourceId is the last field; new members go after it.
        /// </summary>
        ActionSourceId,

        // The names the business objects of part 005 give these properties.
        ActionType = ActivityActionType,
        ActionScope = ActionSource
    }

    /// <summary>
    /// Interface for the NotificationPreference Business Logic Layer.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(NotificationPreferenceData))]
    [ServiceKnownType(typeof(NotificationPreferenceCriteria))]
    [ServiceKnownType(typeof(Criteria<NotificationPreferenceProperty>))]
    public interface INotificationPreference : ICmsObject
    {
        #region CURD operation

        /// <summary>
        /// This method adds a new NotificationPreference with a native event type defined.
        /// </summary>
        /// <param name="preferenceData">Instance of NotificationPreferenceData containing NotificationPreference data.  This type MUST have an Id of 0, indicating it is a new instance</param>
        /// <returns>An NotificationPreferenceData that represents the notification preference that was added including the Id</returns>
        [OperationContract(Action = "Add")]
        NotificationPreferenceData Add(NotificationPreferenceData preferenceData);

        /// <summary>
        /// This method updates a notification preference.
        /// </summary>
        /// <param name="preferenceData">The NotificationPreferenceData.</param>
        [OperationContract(Action="Update")]
        NotificationPreferenceData Update(NotificationPreferenceData preferenceData);

        /// <summary>
        /// This method deletes a NotificationPreference from the system
        /// </summary>
        /// <param name="id">The id of NotificationPreferenceData object.</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// This method retrieves a notification preference from the database
        /// </summary>
        /// <param name="id">ID of the NotificationPreference to Get</param>
        /// <returns>An NotificationPreferenceData object that represents the NotificationPreference to find</returns>
        [OperationContract(Action = "GetItem")]
        NotificationPreferenceData GetItem(long id);

        /// <summary>
        /// Get the notification preference list based on the given criteria.
        /// </summary>
        /// <param name="criteria">The order by criteria.</param>
        /// <returns>A list of Notification item.</returns>
        [OperationContract(Action = "GetList")]
        List<NotificationPreferenceData> GetList(Criteria<NotificationPreferenceProperty> criteria);

        /// <summary>
        /// Gets the notification preference (w/out paging) based on the criteria.
        /// </summary>
        /// <param name="criteria">The criteria to fetch the list.</param>
        [OperationContract(Action = "GetListInternal", Name="GetListInternal")]
        List<NotificationPreferenceData> GetListRef(ref NotificationPreferenceCriteria criteria);

        #endregion      
        /// <summary>
        /// Gets the default notification preferences.
        /// </summary>
        /// <param name="criteria">The criteria.</param>
        /// <returns>A list of all default NotificationPreferences</returns>
        [OperationContract(Action = "GetDefaultPreferenceList")]
        List<NotificationPreferenceData> GetDefaultPreferenceList(Criteria<NotificationPreferenceProperty> criteria);

        /// <summary>
        /// Gets a list of users matching notification preferences for an activity.
        /// </summary>
        /// <param name="activity">The activity.</param>
        /// <returns>A list of users matching notification preferences for an activity</returns>
        [OperationContract(Action = "GetUserNotificationListForActivity")]
        List<UserNotificationData> GetUserNotificationListForActivity(Activity.ActivityData activity, PagingInfo paging);

        /// <summary>
        /// Saves the current user preferences.
        /// </summary>
        /// <param name="preferenceList">The preference list.</param>
        [OperationContract(Action = "SaveUserPreferences")]
        void SaveUserPreferences(List<NotificationPreferenceData> preferenceList);
    }
}
