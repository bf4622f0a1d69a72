/*
 * Manages notification agent settings and looks up agents by forwarding calls to ServiceInstance,
 * built from the NotificationAgentSettingService.svc name, with CloseService in a finally after
 * each call. Listing goes through the service's GetListRef so that a paging total can come back.
 * The public GetList copies TotalRecords onto the caller's criteria, and the explicit interface
 * members route agent-specific criteria to it and send other criteria straight to the service.
 */
namespace Jallavik.Cms.Framework.Services.Settings.Notifications
{
    using System.Collections.Generic;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Notifications;

    using Microsoft.Practices.Unity;

    public class NotificationAgentSettingServiceClient : ServiceClient<INotificationAgentSetting>, INotificationAgentSetting
    {
        [InjectionConstructor]
        public NotificationAgentSettingServiceClient()
            : base("NotificationAgentSettingService.svc")
        {
        }

        public NotificationAgentSettingServiceClient(string authenticationToken)
            : base("NotificationAgentSettingService.svc", authenticationToken)
        {
        }

        public NotificationAgentData Add(NotificationAgentData agentData)
        {
            try
            {
                return this.ServiceInstance.Add(agentData);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Delete(long id)
        {
            try
            {
                this.ServiceInstance.Delete(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        public NotificationAgentData GetItem(long id)
        {
            try
            {
                return this.ServiceInstance.GetItem(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<NotificationAgentData> GetList(NotificationAgentCriteria criteria)
        {
            try
            {
                // The criteria is copied into a base-typed local because GetListRef takes a ref
                // Criteria<NotificationAgentProperty>. The service may set this local to a
                // different object, so the caller's reference is never replaced.
                Criteria<NotificationAgentProperty> criteriaTemplate = criteria;
                List<NotificationAgentData> results = this.ServiceInstance.GetListRef(ref criteriaTemplate);
                // Only the total is copied back: a service reporting 42 matching agents sets
                // criteria.PagingInfo.TotalRecords to 42, and no other field of the returned
                // criteria is copied.
                criteria.PagingInfo.TotalRecords = criteriaTemplate.PagingInfo.TotalRecords;
                return results;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Interface calls with a NotificationAgentCriteria are routed to the public GetList; any
        /// other criteria goes to the service as it is.
        /// </summary>
        List<NotificationAgentData> INotificationAgentSetting.GetListRef(ref Criteria<NotificationAgentProperty> criteria)
        {
            var agentCriteria = criteria as NotificationAgentCriteria;
            if (agentCriteria != null)
            {
                // This branch leaves the ref argument pointing at the same object, whose
                // TotalRecords GetList has updated.
                return this.GetList(agentCriteria);
            }
            try
            {
                // Criteria of any other type is passed by ref, so the caller's variable can end up
                // pointing at whatever criteria the service hands back.
                return this.ServiceInstance.GetListRef(ref criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        List<NotificationAgentData> INotificationAgentSetting.GetList(Criteria<NotificationAgentProperty> criteria)
        {
            // An explicit implementation is reachable only through the interface, hence the cast.
            // The ref goes to this method's own parameter, so a criteria replaced by the service
            // is not seen by the caller.
            return ((INotificationAgentSetting)this).GetListRef(ref criteria);
        }

        public NotificationAgentData Update(NotificationAgentData agentData)
        {
            try
            {
                return this.ServiceInstance.Update(agentData);
            }
            finally
            {
                this.CloseService();
            }
        }


        public NotificationAgent GetAgent(long id)
        {
            try
            {
                return this.ServiceInstance.GetAgent(id);
            }
            finally
            {
                this.CloseService();
            }
        }


        public List<NotificationAgent> GetRegisteredAgentList()
        {
            try
            {
                return this.ServiceInstance.GetRegisteredAgentList();
            }
            finally
            {
                this.CloseService();
            }
        }
    }

}
