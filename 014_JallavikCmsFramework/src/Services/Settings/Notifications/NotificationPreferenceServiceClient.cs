/*
 * Manages notification preferences, default preference lists and per-activity user notifications
 * by forwarding calls to ServiceInstance, built from the NotificationPreferenceService.svc name,
 * with CloseService in a finally after each call. The public GetList passes a local copy of the
 * criteria to the service's GetListRef and copies only the paging total back. The explicit
 * GetListRef reuses it, and the explicit GetList sends preference-typed criteria through it.
 * Default lists come in two forms: one for the specific criteria type, and one for the base
 * Criteria type that is reachable only through the interface.
 */
namespace Jallavik.Cms.Framework.Services.Settings.Notifications
{
    using System.Collections.Generic;

    using Jallavik.Cms.Activity;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Notifications;

    using Microsoft.Practices.Unity;

    public class NotificationPreferenceServiceClient : ServiceClient<INotificationPreference>, INotificationPreference
    {
        [InjectionConstructor]
        public NotificationPreferenceServiceClient()
            : base("NotificationPreferenceService.svc")
        {
        }

        public NotificationPreferenceServiceClient(string authenticationToken)
            : base("NotificationPreferenceService.svc", authenticationToken)
        {
        }

        public NotificationPreferenceData Add(NotificationPreferenceData preferenceData)
        {
            try
            {
                return this.ServiceInstance.Add(preferenceData);
            }
            finally
            {
                this.CloseService();
            }
        }

        public NotificationPreferenceData Update(NotificationPreferenceData preferenceData)
        {
            try
            {
                return this.ServiceInstance.Update(preferenceData);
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

        public NotificationPreferenceData GetItem(long id)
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

        public List<NotificationPreferenceData> GetList(NotificationPreferenceCriteria criteria)
        {
            try
            {
                // A local copy goes by ref to the service, which may hand back another criteria
                // object, while the caller's reference stays on its original object.
                NotificationPreferenceCriteria criteriaTemplate = criteria;
                var results = this.ServiceInstance.GetListRef(ref criteriaTemplate);
                // Copies only TotalRecords: 15 stored preferences yield TotalRecords 15 on the
                // caller's criteria. A null PagingInfo on either object would throw here before
                // the results are returned.
                criteria.PagingInfo.TotalRecords = criteriaTemplate.PagingInfo.TotalRecords;
                return results;
            }
            finally
            {
                this.CloseService();
            }
        }

        List<NotificationPreferenceData> INotificationPreference.GetListRef(ref NotificationPreferenceCriteria criteria)
        {
            // The ref parameter is never reassigned, so the caller keeps the same object, with its
            // TotalRecords updated by GetList.
            return this.GetList(criteria);
        }

        /// <summary>
        /// A NotificationPreferenceCriteria goes through the public GetList; any other Criteria
        /// type goes to the service as it is.
        /// </summary>
        List<NotificationPreferenceData> INotificationPreference.GetList(Criteria<NotificationPreferenceProperty> criteria)
        {
            try
            {
                var preferenceCriteria = criteria as NotificationPreferenceCriteria;
                // Base-typed criteria go to the service's GetList rather than GetListRef, so no
                // paging total is copied back onto them.
                return preferenceCriteria != null
                    ? this.GetList(preferenceCriteria)
                    : this.ServiceInstance.GetList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }


        public List<NotificationPreferenceData> GetDefaultPreferenceList(NotificationPreferenceCriteria criteria)
        {
            try
            {
               return this.ServiceInstance.GetDefaultPreferenceList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        List<NotificationPreferenceData> INotificationPreference.GetDefaultPreferenceList(Criteria<NotificationPreferenceProperty> criteria)
        {
            try
            {
                // Forwards the base-typed criteria as it is, with no cast to
                // NotificationPreferenceCriteria.
                return this.ServiceInstance.GetDefaultPreferenceList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }
        
        public List<UserNotificationData> GetUserNotificationListForActivity(ActivityData activity, PagingInfo paging)
        {
            try
            {
                // The paging info is handed to the service as given, and nothing here copies
                // anything back into it.
                return this.ServiceInstance.GetUserNotificationListForActivity(activity, paging);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void SaveUserPreferences(List<NotificationPreferenceData> preferenceList)
        {
            try
            {
                // The whole list goes to the service in one call, and an empty list is passed on
                // like any other.
                this.ServiceInstance.SaveUserPreferences(preferenceList);
            }
            finally
            {
                this.CloseService();
            }
        }
    }

}
