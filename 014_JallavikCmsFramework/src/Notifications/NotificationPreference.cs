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
    /// Obsolete forwarding wrapper; every method passes its arguments unchanged to
    /// INotificationPreference.
    /// </summary>
    [Obsolete("Use Jallavik.Cms.Framework.Settings.Notifications.NotificationPreferenceManager")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class NotificationPreference : CmsApi<NotificationPreference>
    {
        #region Properties
        /// <summary>
        /// Null until first use; after that the same preference service handles all calls on this
        /// instance.
        /// </summary>
        private Jallavik.Cms.Notifications.INotificationPreference _notificationPreferenceService = null;
        /// <summary>
        /// Property. Gets the preference manager.
        /// </summary>
        protected Jallavik.Cms.Notifications.INotificationPreference NotificationPreferenceService
        {
            get
            {
                if (_notificationPreferenceService == null)
                {
                    // RequestInformation is captured only at this first access, and later changes
                    // to it are not picked up.
                    _notificationPreferenceService = ObjectFactory.GetNotificationPreference(RequestInformation);
                }
                return _notificationPreferenceService;
            }
        }

        #endregion

        #region Contructors

        /// <summary>
        /// The constructor does no service work; the service is created lazily.
        /// </summary>
        public NotificationPreference() : base() { }

        public NotificationPreference(ApiAccessMode mode) : base(mode) { }

        #endregion

        #region Methods
        
        #region CRUD
        /// <summary>
        /// Add a preference setting for a specific user for a specific activity type
        /// <example>
        /// Usage Notes - This API is used to add a new perference for a specific user for a specific activity type.
        /// To add a new permerference for a specific user for a specific activity type:
        ///      Fill in all relevant NotificationPerferenceData.
        ///      Call this API.
        /// </example>  
        /// Permissions - Login Users
        /// </summary>
        /// <param name="preferenceData">NotificationPreferenceData</param>
        /// <exception >
        /// Server error
        /// </exception>
        public void Add(NotificationPreferenceData preferenceData)
        {
            // No validation here; a null or incomplete preferenceData goes on to the service as
            // is.
            NotificationPreferenceService.Add(preferenceData);
        }

        /// <summary>
        /// Save notification preferences for current user. (Default User Preference List is defined in Administrator -> Setting -> Personalization -> Collaboration Settings)
        /// Please note on form submit, form data should contain following form data (on the basis that admin has designated 2 activity types X and Y to be available for user to select) :
        /// [up_X] = A,B,C where A is notification setting for email, B is notification setting for on site message, C is notification setting for rss feed
        /// [up_Y] = A,B,C 
        /// Where A, B, C Value Type = 0 or 1 which stands for the Value Type = NOT_SET and Value Type = SUBSCRIBE respectively.
        /// And also hidden field : up_list of which value = X,Y. 
        /// 
        /// Permissions - Login Users
        /// </summary>
        /// <param name="preferenceList">List of NotificationPreferenceData</param>
        /// <exception >
        /// The SubscriptionTypeCollection or ActivityTypeCollection or ActivityTypeCollection or ActivityType must no be null
        /// </exception>
        public void SaveUserPreferences(List<NotificationPreferenceData> preferenceList)
        {
            // The whole list is handed over in one call; how an empty or null list is treated is
            // decided by the service.
            NotificationPreferenceService.SaveUserPreferences(preferenceList);
        }

        /// <summary>
        /// Update a preference setting for a specific user for a specific activity type
        /// <example>
        /// Usage Notes - This API is used to update a perference for a specific user for a specific activity type.
        /// To update a preference for a specific user for a specific activity type:
        ///      Fill in all relevant NotificationPerferenceData.
        ///      Call this API.
        /// </example>  
        /// Permissions - Login Users
        /// </summary>
        /// <param name="preferenceData">NotificationPreferenceData</param>
        /// <exception >
        /// Server error
        /// </exception>
        public void Update(NotificationPreferenceData preferenceData)
        {
            NotificationPreferenceService.Update(preferenceData);
        }

        /// <summary>
        /// Delete a Preference Setting by Id.
        /// <example>
        /// Usage Notes - This API is used to delete a preference setting.
        /// To delete a preference by ID with preference Id = 3:
        ///      Call this API with the ID of the preference (3 in this case).
        ///  </example>  
        /// Permissions - Login Users
        /// </summary>
        /// <param name="id">long</param>
        /// <exception >
        /// You do not have permission to delete others user preferences.
        /// or Server error
        /// </exception>
        public void Delete(long id)
        {
            // The permission check on other users' preferences happens in the service, not in this
            // wrapper.
            NotificationPreferenceService.Delete(id);
        }

        /// <summary>
        /// Get NotificationPreferenceData with the specified id.
        /// <example>
        /// Usage Notes - This API is used to get a specific notification preference which has the provided id.
        /// To get a preference with id = 3:
        ///      Call this API with id = 3.
        /// </example>  
        /// Permissions - Login Users
        /// </summary>
        /// <param name="id">long</param>
        /// <returns>
        /// NotificationPreferenceData
        /// </returns>
        /// <exception >
        /// Server error
        /// </exception>
        public NotificationPreferenceData GetItem(long id)
        {
            return NotificationPreferenceService.GetItem(id);
        }

        /// <summary>
        /// Get the list of notification preferences matching the specified criteria.
        /// <example>
        /// Usage Notes - This API is used to list all the notification preference data matching the criteria.
        /// To get all the preferences of all notification preferences:
        ///      Call this API with default criteria.
        /// To get all the enable user preferences:
        ///      Fill in criteria adding filter with NotificationProperty.IsEnable Equal to true 
        ///      Call this API.
        /// </example>  
        /// Permissions - Login Users
        /// </summary>
        /// <param name="criteria">Criteria(of NotificationPreferencProperty)</param>
        /// <returns>
        /// List of NotificationPreferenceData
        /// </returns>
        /// <exception >
        /// Server error
        /// </exception>
        public List<NotificationPreferenceData> GetList(Criteria<NotificationPreferenceProperty> criteria)
        {
            // The criteria are forwarded untouched, with no default filter added here.
            return NotificationPreferenceService.GetList(criteria);
        }

        /// <summary>
        /// Get the List of Default Preference. The user preference list is defined in Administrator -> Setting -> Personalization -> Collaboration Settings.
        /// <example>
        /// Usage Notes - This API is used to list the default activity type and notification agents enabled by the administrator.
        /// To get all the default user activity type and notification agents:
        ///      Call this API with no criteria.
        /// To get all all the activity type and notification agents for email:
        ///      Fill in criteria adding filter with NotificationProperty.NotificationAgentId Equal to NotificationAgent.EmailAgent 
        ///      Call this API.
        /// </example>  
        /// Permissions - Login Users
        /// </summary>
        /// <param name="criteria">Criteria(of NotificationPreferencProperty)</param>
        /// <returns>
        /// List of NotificationPreferenceData
        /// </returns>
        /// <exception >
        /// Server error
        /// </exception>
        public List<Jallavik.Cms.Notifications.NotificationPreferenceData> GetDefaultPreferenceList(Criteria<NotificationPreferenceProperty> criteria)
        {
            // Returns the administrator's default list, not the preferences a user has saved.
            return NotificationPreferenceService.GetDefaultPreferenceList(criteria);
        }

        /// <summary>
        /// Get the list of user to be notified with their preference settings of the given activity (provided)
        /// Permissions - Login User
        /// </summary>
        /// <param name="activity">Activity Data. (Currently only content activities are supported - see Jallavik.Cms.Activity.ActivityData.PrimaryType and Jallavik.Cms.Activity.ActivityData.SecondaryType)</param>
        /// <param name="paging">Paging Info. You can leave this null if you do not need to paginate the result.</param>
        /// <returns>List of all Users : identified by UserData with its infomation attached (in the general sense) , the content it needs to notify about + the Notification Settings (email, onsite or rss) that he has subscribed to with this content and event.</returns>
        /// <exception cref="Jallavik.Cms.Common.EkException">
        /// The ActivityData must not be null
        /// </exception>
        public List<Jallavik.Cms.Notifications.UserNotificationData> GetUserNotificationListForActivity(Jallavik.Cms.Activity.ActivityData activity, PagingInfo paging)
        {
            // paging may be null, as noted above; it is passed through without being replaced by a
            // default.
            return NotificationPreferenceService.GetUserNotificationListForActivity(activity, paging);
        }

        #endregion

        #endregion
    }
}
