using System;
using System.Collections.Generic;
using System.ComponentModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Notifications;
using static Jallavik.Cms.ObjectFactory;

namespace Jallavik.Cms.Framework.Notifications
{
    /// <summary>
    /// Obsolete forwarding wrapper over IUserNotificationSetting.
    /// </summary>
    [Obsolete("Use Jallavik.Cms.Framework.Settings.Notifications.UserNotificationSettingManager")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class UserNotificationSetting : CmsApi<UserNotificationSetting>
    {
        #region Properties
        /// <summary>
        /// Null until UserSettingService is first read, then reused for the life of the instance.
        /// </summary>
        private IUserNotificationSetting _userSettingService = null;
        /// <summary>
        /// Property. Gets the user setting manager.
        /// </summary>
        protected IUserNotificationSetting UserSettingService
        {
            get
            {
                if (_userSettingService == null)
                {
                    // Created once from RequestInformation at first access; later context changes
                    // are not seen.
                    _userSettingService = ObjectFactory.GetUserNotificationSetting(RequestInformation);
                }
                return _userSettingService;
            }
        }
        #endregion

        #region Contructors
        /// <summary>
        /// Initializes a new instance of the UserNotificationSetting class.
        /// </summary>
        public UserNotificationSetting() : base() { }

        /// <summary>
        /// Initializes a new instance of the UserNotificationSetting class.
        /// </summary>
        /// <param name="mode">ApiAccessMode value</param>
        public UserNotificationSetting(ApiAccessMode mode) : base(mode) { }

        #endregion

        #region Methods
        #region CRUD
        /// <summary>
        /// Add a User Notification Setting for a specific user for a specific notification agent.
        /// <example>
        /// Usage Notes - This API is used to add a new User Notification Setting for a specific user for a specific agent
        /// To add a new User Notification Setting for a specific user for a specific notification agent:
        ///      Fill in all relevant UserNotificationSettingData.
        ///      Call this API.
        /// </example>  
        /// Permissions - Login User 
        /// </summary>
        /// <param name="userSettingData">UserNotificationSettingData</param>
        /// <exception >
        /// Server Error
        /// </exception>
        public void Add(UserNotificationSettingData userSettingData)
        {
            // No checks or logging here; service errors propagate unchanged.
            UserSettingService.Add(userSettingData);
        }

        /// <summary>
        /// Update a User Notification Setting for a specific user for a specific agent (email address that notification message will be sent to) with Validation.
        /// Permissions - Login User 
        /// </summary>
        /// <param name="userSettingData">UserNotificationSettingData</param>
        /// <exception >
        /// The notification setting must not be null
        /// </exception>
        public void Update(UserNotificationSettingData userSettingData)
        {
            // Validation of the setting, including the null case, happens inside the service.
            UserSettingService.Update(userSettingData);
        }

        /// <summary>
        /// Delete a User Notification Setting by Id.
        /// <example>
        /// Usage Notes - This API is used to delete a user notification setting.
        /// To delete a user notification setting by ID with userNotification Id = 3:
        ///      Call this API with the ID of the user notification setting (3 in this case).
        ///  </example>  
        /// Permissions - Login User 
        /// </summary>
        /// <param name="id">long</param>
        /// <exception >
        /// Server error
        /// </exception>
        public void Delete(long id)
        {
            // The id is passed through without a range check; how zero or negative ids are handled
            // is decided by the service.
            UserSettingService.Delete(id);
        }

        /// <summary>
        /// Get the UserNotificationSettingData with the specified id.
        /// <example>
        /// Usage Notes - This API is used to get a specific  user notification setting data which has the provided id.
        /// To get a user notification setting with id = 3:
        ///      Call this API with id = 3.
        /// </example>  
        /// Permissions - Login User 
        /// </summary>
        /// <param name="id">long</param>
        /// <returns>UserNotificationSettingData</returns>
        /// <exception >
        /// Server error
        /// </exception>
        public UserNotificationSettingData GetItem(long id)
        {
            return UserSettingService.GetItem(id);
        }

        /// <summary>
        /// Get the list of user notification settings matching the specified criteria. The notification setting is differential for every Email Address provided by user.
        /// <example>
        /// Usage Notes - This API is used to list all the user notification setting data matching the criteria.
        /// To get all the setting of all notification users:
        ///      Call this API with default criteria.
        /// To get all the enable user notifications:
        ///      Fill in criteria adding filter with UserNotificationSettingProperty.IsEnable Equal to true 
        ///      Call this API.
        /// </example>  
        /// Permissions - Login User 
        /// </summary>
        /// <param name="criteria">Criteria(of UserNotificationSettingProperty)</param>
        /// <returns>List of UserNotificationSettingData</returns>
        /// <exception >
        /// Server error
        /// </exception>
        public List<UserNotificationSettingData> GetList(Criteria<UserNotificationSettingProperty> criteria)
        {
            // The criteria are forwarded as given.
            return UserSettingService.GetList(criteria);
        }
        #endregion

        /// <summary>
        /// Verify the confirmation code.
        /// Permissions - Login User 
        /// </summary>
        /// <param name="userSettingId">long</param>
        /// <param name="verificationCode">string</param>
        /// <returns>true if the pair of are correct. otherwise, false (if validation code and user setting not matched, or the user notification is already verified)</returns>
        /// <exception >
        /// Server error
        /// </exception>
        public bool VerifyValidationCode(long userSettingId, string verificationCode)
        {
            // A false result covers both a code that does not match and a setting that is already
            // verified; the return value alone cannot tell which.
            return UserSettingService.VerifyValidationCode(userSettingId, verificationCode);
        }
        #endregion
    }
}
