/*
 * Wraps an INotificationAgentSetting service to manage notification agent records and to fetch
 * agent objects. The service is obtained from ObjectFactory with the current RequestInformation on
 * first use and then cached. Methods pass arguments and results straight through with no logging
 * or exception handling, so any service exception reaches the caller unchanged.
 */
using System.Collections.Generic;
using Jallavik.Cms.Notifications;
using Jallavik.Cms.Common;
using System.Web.Services;
using System.Web;

namespace Jallavik.Cms.Framework.Settings.Notifications
{
    /// <summary>
    /// The base class is parameterized with NotificationAgentSetting from the
    /// Framework.Notifications namespace rather than with this manager type.
    /// </summary>
    public class NotificationAgentSettingManager : CmsApi<Framework.Notifications.NotificationAgentSetting>
    {
        #region Constructors

        public NotificationAgentSettingManager()
        {
        }

        public NotificationAgentSettingManager(ApiAccessMode mode)
            : base(mode)
        {

        }

        #endregion

        #region Properties

        protected INotificationAgentSetting AgentSettingService
        {
            get
            {
                return _agentSettingService ?? (_agentSettingService = Jallavik.Cms.ObjectFactory.GetNotificationAgentSetting(this.RequestInformation));
            }
        }

        private INotificationAgentSetting _agentSettingService;
        #endregion


        public NotificationAgentData Add(NotificationAgentData agentData)
        {
            return AgentSettingService.Add(agentData);
        }

        public NotificationAgentData Update(NotificationAgentData agentData)
        {
            return AgentSettingService.Update(agentData);
        }

        public void Delete(long id)
        {
            AgentSettingService.Delete(id);
        }

        public NotificationAgentData GetItem(long id)
        {
            return AgentSettingService.GetItem(id);
        }

        public List<NotificationAgentData> GetList(NotificationAgentCriteria criteria)
        {
            return AgentSettingService.GetList(criteria);
        }

        /// <summary>
        /// GetAgent and GetRegisteredAgentList return NotificationAgent objects, not the
        /// NotificationAgentData records handled by the CRUD methods.
        /// </summary>
        public NotificationAgent GetAgent(long id)
        {
            return AgentSettingService.GetAgent(id);
        }

        public List<NotificationAgent> GetRegisteredAgentList()
        {
            return AgentSettingService.GetRegisteredAgentList();
        }
    }
}
