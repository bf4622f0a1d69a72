/*
 * Manages users' notification settings and checks verification codes by forwarding each call to
 * ServiceInstance, built from the UserNotificationSettingService.svc name, with CloseService in a
 * finally after it. Listing follows one path: the explicit GetListRef and, for the specific
 * criteria type, the explicit GetList both reach the public GetList. That method sends a local
 * copy of the criteria by ref and copies only the paging total back.
 */
namespace Jallavik.Cms.Framework.Services.Settings.Notifications
{
    using System.Collections.Generic;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Notifications;

    using Microsoft.Practices.Unity;

    public class UserNotificationSettingServiceClient : ServiceClient<IUserNotificationSetting>, IUserNotificationSetting
    {
        [InjectionConstructor]
        public UserNotificationSettingServiceClient()
            : base("UserNotificationSettingService.svc")
        {
        }

        public UserNotificationSettingServiceClient(string authenticationToken)
            : base("UserNotificationSettingService.svc", authenticationToken)
        {
        }

        public UserNotificationSettingData Add(UserNotificationSettingData userSettingData)
        {
            try
            {
                return this.ServiceInstance.Add(userSettingData);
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

        public UserNotificationSettingData GetItem(long id)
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


        public List<UserNotificationSettingData> GetList(UserNotificationSettingCriteria criteria)
        {
            try
            {
                // The service may replace this local copy through the ref parameter, and the
                // caller's own reference is left untouched.
                UserNotificationSettingCriteria criteriaTemplate = criteria;
                var results = this.ServiceInstance.GetListRef(ref criteriaTemplate);
                // A service reporting 8 matching settings sets the caller's TotalRecords to 8, and
                // no other field of the returned criteria is copied.
                criteria.PagingInfo.TotalRecords = criteriaTemplate.PagingInfo.TotalRecords;
                return results;
            }

            finally
            {
                this.CloseService();
            }
        }

        List<UserNotificationSettingData> IUserNotificationSetting.GetListRef(
            ref UserNotificationSettingCriteria criteria)
        {
            // The ref parameter is not reassigned, so the caller's variable still points at its
            // own criteria, now with TotalRecords set.
            return this.GetList(criteria);
        }

        /// <summary>
        /// Only a UserNotificationSettingCriteria passes the "as" cast; any other type is passed
        /// to the service as is.
        /// </summary>
        List<UserNotificationSettingData> IUserNotificationSetting.GetList(
            Criteria<UserNotificationSettingProperty> criteria)
        {
            try
            {
                var specificCriteria = criteria as UserNotificationSettingCriteria;
                // Other criteria types reach the service's GetList, which takes no ref, so no
                // paging total returns to the caller.
                return specificCriteria != null
                    ? this.GetList(specificCriteria)
                    : this.ServiceInstance.GetList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        public UserNotificationSettingData Update(UserNotificationSettingData userSettingData)
        {
            try
            {
                return this.ServiceInstance.Update(userSettingData);
            }
            finally
            {
                this.CloseService();
            }
        }

        public bool VerifyValidationCode(long userSettingId, string verificationCode)
        {
            try
            {
                // The bool result comes from the service, which does the check, and the code is
                // not inspected here.
                return this.ServiceInstance.VerifyValidationCode(userSettingId, verificationCode);
            }
            finally
            {
                this.CloseService();
            }
        }
    }

}
