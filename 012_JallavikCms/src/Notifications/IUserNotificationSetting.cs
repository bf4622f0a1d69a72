using System.Collections.Generic;
using Microsoft.VisualBasic;
using System.ServiceModel;

namespace Jallavik.Cms.Notifications
{
    #region Usings

    using Common;

    #endregion

    /// <summary>
    /// Members of this enum name the columns a Criteria of UserNotificationSettingProperty can
    /// filter or sort on; their order sets their underlying values, so add new members at the end.
    /// </summary>
    public enum UserNotificationSettingProperty
    {
        Id,
        UserId,
        AgentId,
        VerificationCode,
        IsEnabled,

        // The names the business objects of part 005 give these properties.
        AgentSettings,
        AgentType,
        AgentName,
        UserSettingId = Id
    }

    /// <summary>
    /// Filter and sort fields for user notification data; members keep their positional values, so
    /// reordering changes what stored or serialized values mean.
    /// </summary>
    public enum UserNotificationDataProperty
    {
        Id,
        UserId,
        ObjectType,
        ObjectId,
        AgentId,
        ActionType,
        ActionSource
    }

    /// <summary>
    /// Interface for the UserNotificationSetting Business Logic Layer.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(UserNotificationSettingCriteria))]
    [ServiceKnownType(typeof(UserNotificationSettingData))]
    public interface IUserNotificationSetting : ICmsObject
    {
        #region CURD operation

        /// <summary>
        /// This method adds a new userNotificationSetting
        /// </summary>
        /// <param name="userSettingData">Instance of UserNotificationSettingData containing UserNotificationSetting data.  This type MUST have an Id of 0, indicating it is a new instance</param>
        /// <returns>An UserNotificationSettingData that represents the notification setting that was added including the Id</returns>
        [OperationContract(Action = "Add")]
        UserNotificationSettingData Add(UserNotificationSettingData userSettingData);

        /// <summary>
        /// This method updates a user notification setting.
        /// </summary>
        /// <param name="userSettingData">The UserNotificationSettingData.</param>
        [OperationContract(Action = "Update")]
        UserNotificationSettingData Update(UserNotificationSettingData userSettingData);

        /// <summary>
        /// This method deletes an user notification from the system
        /// </summary>
        /// <param name="id">The id of a UserNotificationData object that needs to be delete.</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// This method retrieves an user uotification from the database
        /// </summary>
        /// <param name="id">ID of the userNotificationSetting to Get</param>
        /// <returns>An UserNotificationSettingData object that represents the userNotificationSetting to find</returns>
        [OperationContract(Action = "GetItem")]
        UserNotificationSettingData GetItem(long id);

        #endregion

        #region Retrieve UserNotificationSettingData objects

        /// <summary>
        /// Gets the notification list.
        /// </summary>
        /// <param name="criteria">The order by criteria.</param>
        /// <returns>A list of user notification settings.</returns>
        [OperationContract(Action = "GetList")]
        List<UserNotificationSettingData> GetList(Criteria<UserNotificationSettingProperty> criteria);

        /// <summary>
        /// This method returns a list of user notification settings matching the criteria.
        /// </summary>
        /// <param name="criteria">Items to return</param>
        /// <returns>A list of all user notification matched the criteria</returns>
        [OperationContract(Action = "GetListInternal" , Name="GetListInternal")]
        List<UserNotificationSettingData> GetListRef(ref UserNotificationSettingCriteria criteria);

        #endregion

        /// <summary>
        /// Checks the given verification code against the setting with userSettingId and reports
        /// whether it matched; the setting is identified by id alone.
        /// </summary>
        [OperationContract(Action = "VerifyValidationCode")]
        bool VerifyValidationCode(long userSettingId, string verificationCode);
    }
}
