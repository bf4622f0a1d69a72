/*
 * Manages a user's settings for a notification agent and the verification codes that some agents
 * require. Add and Update validate the data and look up the agent provider through the agent
 * setting service. When that agent asks for validation, they store a short code with the record
 * and send it through the same agent after saving. VerifyValidationCode checks a code the user
 * enters; on a match it clears the code and enables the setting again. Saves and deletes go
 * through NotificationUserSettingDal, and Update and Delete then notify the configured strategies.
 */
using System;
using System.Data.SqlClient;
using System.Collections.Generic;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Content;
using Jallavik.Cms.Search;
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.Community;
using Jallavik.Cms.Framework;
using Jallavik.Cms.User;
using Jallavik.Cms.Notifications.Provider;
using Jallavik.Cms.Notifications.DataIO;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Notifications
{
    /// <summary>
    /// Methods to manage UserNotificationSetting
    /// </summary>
    public class UserNotificationSetting : IUserNotificationSetting, ICmsObject
    {
        #region constructors
        /// <summary>
        /// Unlike the other constructor, this one leaves the request information unset.
        /// RequestInformation has to be assigned before any method reaches DalInstance or the agent
        /// lookup.
        /// </summary>
        public UserNotificationSetting()
        {
        }
        public UserNotificationSetting(EkRequestInformation requestInformation)
        {
            _requestInformation = requestInformation;
        }
        #endregion

        #region Data Members

        private EkRequestInformation _requestInformation;
        private Jallavik.Cms.Notifications.DataIO.NotificationUserSettingDal _dalInstance;
        private List<Cms.Extensibility.UserNotificationSettingStrategy> _userNotificationSettingStrategyList;
        #endregion

        #region Properties
        /// <summary>
        /// Throws InvalidOperationException while no request information is set; otherwise builds
        /// the DAL once and keeps it for later calls.
        /// </summary>
        protected Jallavik.Cms.Notifications.DataIO.NotificationUserSettingDal DalInstance
        {
            get
            {
                if (_requestInformation == null)
                {
                    throw new InvalidOperationException("RequestInformation must be set before methods can be fully used.");
                }

                if (_dalInstance == null)
                {
                    _dalInstance = new NotificationUserSettingDal(_requestInformation);
                }

                return _dalInstance;
            }
            set
            {
                _dalInstance = value;
            }
        }

        /// <summary>
        /// Gets or sets the request information.
        /// </summary>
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

        #endregion

        #region Public Methods

        /// <summary>
        /// Save a NotificationUserSetting
        /// </summary>
        /// <param name="userSettingData">UserNotificationSettingData type with data for save</param>
        public UserNotificationSettingData Add(UserNotificationSettingData userSettingData)
        {
            ValidationResults results = userSettingData.Validate();
            if (!results.IsValid)
            {
                throw new CmsException(EkFunctions.GetAllValidationMessages(results));
            }

            // The agent is found from the record's AgentId by way of the stored agent's name. Null
            // means no configured provider has that name, and then no code is generated or sent.
            NotificationAgent agent = ObjectFactory.GetNotificationAgentSetting(RequestInformation).GetAgent(userSettingData.AgentId);
            if (agent != null && agent.IsValidationRequired)
            {
                // The default string form of a GUID starts with hex digits, so the code is five
                // characters from 0-9 and a-f. For example, a GUID beginning 3f2a9c1b gives 3f2a9.
                userSettingData.VerificationCode = Guid.NewGuid().ToString().Substring(0, 5);
            }
            
            // The code is set before Save so that it is stored with the record, and it is sent
            // only after Save succeeds.
            DalInstance.Save(userSettingData);

            if (agent != null && agent.IsValidationRequired)
            {
                SendVerificationCode(agent, userSettingData);
            }
            return userSettingData;
        }

        /// <summary>
        /// Update a NotificationUserSetting
        /// </summary>
        /// <param name="userSettingData">UserNotificationSettingData type with data for updating</param>
        public UserNotificationSettingData Update(UserNotificationSettingData userSettingData)
        {
            ValidationResults results = userSettingData.Validate();
            if (!results.IsValid)
            {
                throw new CmsException(EkFunctions.GetAllValidationMessages(results));
            }

            NotificationAgent agent = ObjectFactory.GetNotificationAgentSetting(RequestInformation).GetAgent(userSettingData.AgentId);
            bool sendVerificationCode = false;
            if (agent != null && agent.IsValidationRequired)
            {
                // Check to see if we need a verify code
                UserNotificationSettingData existingSettingIfExists = GetItem(userSettingData.Id);
                // A new code is issued if the stored record still holds an unconfirmed code, or if
                // ReValidationRequired returns true when comparing the new agent settings with the
                // stored ones. The setting is then disabled until VerifyValidationCode succeeds.
                if (!string.IsNullOrEmpty(existingSettingIfExists.VerificationCode) || userSettingData.AgentSettings.ReValidationRequired(existingSettingIfExists.AgentSettings))
                {
                    userSettingData.VerificationCode = Guid.NewGuid().ToString().Substring(0, 5);
                    sendVerificationCode = true;
                    userSettingData.IsEnabled = false;
                }
            }

            // When no new code is needed, VerificationCode and IsEnabled are saved as the caller
            // supplied them.
            DalInstance.Save(userSettingData);

            if (sendVerificationCode)
            {
                SendVerificationCode(agent, userSettingData);
            }

            // Strategies run after the save and after any verification message has been sent.
            OnAfterUpdate(userSettingData);
            return userSettingData;
        }

        /// <summary>
        /// Delete NotificationUserSetting. 
        /// </summary>
        /// <param name="id">Specifies NotificationUserSetting to delete.</param>
        public void Delete(long id)
        {
            DalInstance.Delete(id);
            // Strategies are notified only if the DAL delete did not throw.
            OnAfterDelete(id);
        }

        /// <summary>
        /// Returns a NotificationUserSetting.
        /// </summary>
        /// <param name="id">The item to return.</param>
        public UserNotificationSettingData GetItem(long id)
        {
            UserNotificationSettingCriteria criteria = new UserNotificationSettingCriteria();
            // A single UserSettingId filter; the first returned row is the result, or null when no
            // row matches.
            criteria.AddFilter(UserNotificationSettingProperty.UserSettingId, CriteriaFilterOperator.EqualTo, id);
            List<UserNotificationSettingData> notificationSetting = GetList(criteria);
            if (notificationSetting.Count > 0)
            {
                return notificationSetting[0];
            }
            return null;
        }

        /// <summary>
        /// Returns a list of NotificationUserSettings.
        /// </summary>
        /// <param name="criteria">The criteria to use for the query.</param>
        /// <returns>A list of NotificationUserSettings.</returns>
        public List<UserNotificationSettingData> GetList(Criteria<UserNotificationSettingProperty> criteria)
        {
            return DalInstance.GetList(criteria);
        }

        /// <summary>
        /// Returns a list of UserNotificationSettings.
        /// </summary>
        /// <param name="criteria">The criteria to use for the query.</param>
        /// <returns>A list of UserNotificationSettings.</returns>
        List<UserNotificationSettingData> IUserNotificationSetting.GetListRef(ref UserNotificationSettingCriteria criteria)
        {
            // The ref parameter is only read, so the caller's criteria reference stays as it was.
            return GetList(criteria);
        }

        public bool VerifyValidationCode(long userSettingId, string verificationCode)
        {
            UserNotificationSettingData settingData = GetItem(userSettingId);
            // Both strings are lowered before comparing, so ABC12 matches abc12. On a mismatch
            // nothing is saved and the method returns false.
            if (settingData.VerificationCode.ToLower() == verificationCode.ToLower())
            {
                // Clearing the code marks the setting as verified, and the setting is enabled again.
                settingData.VerificationCode = string.Empty;
                settingData.IsEnabled = true;
                DalInstance.Save(settingData);
                return true;
            }
            return false;
        }

        private void SendVerificationCode(NotificationAgent agent, UserNotificationSettingData userSettingData)
        {
            // Builds a one-off UserNotificationData carrying the agent's name and the user's agent
            // settings, so the agent can deliver with those settings. The same text is passed
            // twice to NotificationMessageData, together with the title.
            string message = string.Format("Please return to the site and enter this validation code {0} to confirm your notification settings.", userSettingData.VerificationCode);
            UserNotificationData userNotificationData = new UserNotificationData();
            userNotificationData.AgentName = agent.Name;
            userNotificationData.AgentSettings = userSettingData.AgentSettings;
            NotificationMessageData agentMessage = new NotificationMessageData(message, message, "Notification Verification", userNotificationData);
            agent.Send(agentMessage);
        }


        #endregion

        #region Strategy Methods

        protected List<Cms.Extensibility.UserNotificationSettingStrategy> UserNotificationSettingStrategyList
        {
            get
            {
                if (this._userNotificationSettingStrategyList == null)
                {
                    // Loaded once per instance under the key UserNotificationSetting and reused by
                    // both callbacks.
                    _userNotificationSettingStrategyList = ObjectFactory.GetStrategyList<Cms.Extensibility.UserNotificationSettingStrategy>("UserNotificationSetting");
                }
                return this._userNotificationSettingStrategyList;
            }
        }

        protected void OnAfterDelete(long id)
        {
            foreach (Cms.Extensibility.UserNotificationSettingStrategy strategy in UserNotificationSettingStrategyList)
            {
                Cms.Extensibility.CmsEventArgs e = new Cms.Extensibility.CmsEventArgs(id, RequestInformation);

                strategy.OnAfterDelete(id, e);
            }
        }

        protected void OnAfterUpdate(UserNotificationSettingData userNotSettingList)
        {
            foreach (Cms.Extensibility.UserNotificationSettingStrategy strategy in UserNotificationSettingStrategyList)
            {
                // Each strategy receives the updated data and fresh event args carrying its Id.
                Cms.Extensibility.CmsEventArgs e = new Cms.Extensibility.CmsEventArgs(userNotSettingList.Id, RequestInformation);

                strategy.OnAfterUpdate(userNotSettingList, e);
            }
        }

        #endregion

    }
}
