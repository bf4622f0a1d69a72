/*
 * Reads and sets which activity types a user allows to be published, along with the default list.
 * Each call is forwarded to ServiceInstance, built from the
 * NotificationPublishPreferenceService.svc name, with CloseService in a finally after every call.
 * The client caches nothing, so each answer comes from a fresh service call.
 */
namespace Jallavik.Cms.Framework.Services.Settings.Notifications
{
    using System.Collections.Generic;

    using Jallavik.Cms.Notifications;

    using Microsoft.Practices.Unity;

    public class NotificationPublishPreferenceServiceClient : ServiceClient<INotificationPublishPreference>, INotificationPublishPreference
    {
        [InjectionConstructor]
        public NotificationPublishPreferenceServiceClient()
            : base("NotificationPublishPreferenceService.svc")
        {
        }

        public NotificationPublishPreferenceServiceClient(string authenticationToken)
            : base("NotificationPublishPreferenceService.svc", authenticationToken)
        {
        }

        public List<NotificationPublishPreferenceData> GetList(long userId)
        {
            try
            {
                return this.ServiceInstance.GetList(userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Add(long userId, List<long> ActivityTypeIdList)
        {
            try
            {
                // The user id and the activity type id list go to the service in one call, and
                // nothing comes back to the caller.
                this.ServiceInstance.Add(userId, ActivityTypeIdList);
            }
            finally
            {
                this.CloseService();
            }
        }

        public bool AllowPublication(long userId, long activityTypeId)
        {
            try
            {
                // The bool comes straight from the service for this pair of user and activity
                // type.
                return this.ServiceInstance.AllowPublication(userId, activityTypeId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<NotificationPublishPreferenceData> GetDefaultList()
        {
            try
            {
                return this.ServiceInstance.GetDefaultList();
            }
            finally
            {
                this.CloseService();
            }
        }

        public void UpdateDefaultPreferences(List<long> ActivityTypeIdList)
        {
            try
            {
                // Sends the list of activity type ids for the defaults in a single call.
                this.ServiceInstance.UpdateDefaultPreferences(ActivityTypeIdList);
            }
            finally
            {
                this.CloseService();
            }
        }
    }

}
