using System;
using System.Collections.Generic;
using System.ComponentModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Notifications;
using static Jallavik.Cms.ObjectFactory;

namespace Jallavik.Cms.Framework.Notifications
{
    /// <summary>
    /// Kept for callers of the old type; it forwards to the same agent-setting service calls
    /// without adding behaviour.
    /// </summary>
    [Obsolete("Use Jallavik.Cms.Framework.Settings.Notifications.NotificationAgentSettingManager")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class NotificationAgentSetting : CmsApi<NotificationAgentSetting>
    {
        #region Properties
        /// <summary>
        /// Stays null until AgentSettingService is first read; one service instance then serves
        /// every later call on this object.
        /// </summary>
        private INotificationAgentSetting _agentSettingService = null;
        /// <summary>
        /// Property. Gets the agent setting manager.
        /// </summary>
        protected INotificationAgentSetting AgentSettingService
        {
            get
            {
                if (_agentSettingService == null)
                {
                    // Built from RequestInformation at first access, so the caller's request
                    // context at that moment is the one the service keeps.
                    _agentSettingService = ObjectFactory.GetNotificationAgentSetting(RequestInformation);
                }
                return _agentSettingService;
            }
        }

        #endregion

        #region Contructors

        /// <summary>
        /// Construction does no service work; nothing is created until a method is called.
        /// </summary>
        public NotificationAgentSetting() : base() { }

        public NotificationAgentSetting(ApiAccessMode mode) : base(mode) { }

        #endregion

        #region Methods

        #region CRUD

        /// <summary>
        /// Add a Notification Agent Setting. 
        /// <example>
        /// Usage Notes - This API is used to add the setting of notification agent.
        /// To Add an Agent Setting:
        ///      Fill in all relevant NotificationAgentData.
        ///      Call this API.
        /// </example>  
        /// Permissions - Administrator 
        /// </summary>
        /// <param name="agentData">NotificationAgesntData</param>
        /// <exception >
        /// Server error
        /// </exception>
        public void Add(Jallavik.Cms.Notifications.NotificationAgentData agentData)
        {
            // Passed through unchanged; no null check or validation happens here, so a null
            // agentData is handled, or rejected, by the service.
            AgentSettingService.Add(agentData);
        }

        /// <summary>
        /// Update a Notification Agent Setting.
        /// Permissions - Administrator 
        /// </summary>
        /// <param name="agentData">NotificationAgentData</param>
        /// <exception >
        /// Server error
        /// </exception>
        public void Update(Jallavik.Cms.Notifications.NotificationAgentData agentData)
        {
            AgentSettingService.Update(agentData);
        }

        /// <summary>
        /// Delete a notification agent setting by Id.
        /// <example>
        /// Usage Notes - This API is used to delete a agent setting.
        /// To delete a agent by ID with notification agent Id = 3:
        ///      Call this API with the ID of the agend setting (3 in this case).
        ///  </example>  
        /// Permissions - Administrator 
        /// </summary>
        /// <param name="id">long</param>
        /// <exception >
        /// Server error
        /// </exception>
        public void Delete(long id)
        {
            // No try/catch in this class, so errors from the service are neither logged nor
            // wrapped here.
            AgentSettingService.Delete(id);
        }

        /// <summary>
        /// Get the notification agent setting that mapped to the specific id. The return notification agent setting contains Data Only without any logic to send notification message out.
        /// <example>
        /// Usage Notes - This API is used to get a specific notification agent data which has the provided id.
        /// To get a notification agent with id = 3:
        ///      Call this API with id = 3.
        /// </example>  
        /// Permissions - Administrator
        /// </summary>
        /// <param name="id">long</param>
        /// <returns>
        /// agent setting data that mapped to the specific id.
        /// </returns>
        /// <exception >
        /// Server error
        /// </exception>
        public NotificationAgentData GetItem(long id)
        {
            return AgentSettingService.GetItem(id);
        }

        /// <summary>
        /// Get the list of all notification agent data.
        /// <example>
        /// Usage Notes - This API is used to list all the notification agent data matching the criteria.
        /// To get all the setting of all notification agents:
        ///      Call this API with default criteria.
        /// To get all the enable notification agents:
        ///      Fill in criteria adding filter with NotificationAgentProperty.IsEnable Equal to true 
        ///      Call this API.
        /// </example>  
        /// Permissions - Administrator
        /// </summary>
        /// <param name="criteria">Criteria(of NotificationAgentProperty)</param>
        /// <returns>
        /// the list of all notification agents settings
        /// </returns>
        /// <exception >
        /// Server error
        /// </exception>
        public List<NotificationAgentData> GetList(Criteria<NotificationAgentProperty> criteria)
        {
            // The criteria object is forwarded as given; the filters and paging on it are applied
            // by the service.
            return AgentSettingService.GetList(criteria);
        }
        #endregion

        /// <summary>
        /// Get the notification agent that mapped to the specific id. The return notification agent is complete agent object which can generate and send out notification message on demand.
        /// <example>
        /// Usage Notes - This API is used to get a specific notification agent which has the provided id.
        /// To get a notification agent with id = 3:
        ///      Call this API with id = 3.
        /// </example>  
        /// Permissions - Administrator
        /// </summary>
        /// <param name="id">long</param>
        /// <returns>
        /// agent with the specific id.
        /// </returns>
        public NotificationAgent GetAgent(long id)
        {
            // Returns a working agent object, unlike GetItem, which returns data only.
            return AgentSettingService.GetAgent(id);
        }

        /// <summary>
        /// Get a list of notification agents that are registered in alpha. This is not agents that are registered in database.
        /// In other words, these are the agents we ship with alpha. There are some agents in alpha that are registered in database
        /// by default but have no logic to manipulate any opertion. 
        /// </summary>
        /// <returns>
        /// List of registered Notification Agents.
        /// </returns>
        public List<NotificationAgent> GetRegisteredAgentList()
        {
            // Lists the agents built into the system rather than the rows stored in the database,
            // so the two lists can differ.
            return AgentSettingService.GetRegisteredAgentList();
        }
        #endregion
    }
}
