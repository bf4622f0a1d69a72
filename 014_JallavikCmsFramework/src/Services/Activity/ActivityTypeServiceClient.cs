/*
 * Client-side proxy for activity types on ActivityTypeService.svc. Each operation forwards to
 * ServiceInstance and calls CloseService in a finally block. Add copies the returned Id onto the
 * argument. GetList runs the service's by-ref list call on a local copy of the criteria reference
 * and copies back only the total record count. The explicit GetListRef simply delegates to
 * GetList.
 */
using System.Collections.Generic;
using System.ServiceModel;
using Microsoft.Practices.Unity;
using Jallavik.Cms;
using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.Services.Activity
{
    public class ActivityTypeServiceClient : ServiceClient<IActivityType>, IActivityType, ICmsObject
    {
        [InjectionConstructor]
        public ActivityTypeServiceClient() : base("ActivityTypeService.svc") {}

        public ActivityTypeServiceClient(string authenticationToken) : base("ActivityTypeService.svc", authenticationToken) {}

        public ActivityTypeData Add(ActivityTypeData activityTypeData)
        {
            try
            {
                // Both objects are read and written through their CmsData<ActivityTypeData> view
                // to reach Id. A returned Id of 15 becomes the argument's Id too.
                var tempActivityTypeData = ServiceInstance.Add(activityTypeData);
                ((CmsData<ActivityTypeData>)activityTypeData).Id = ((CmsData<ActivityTypeData>)tempActivityTypeData).Id;
                return tempActivityTypeData;
            }
            finally
            {
                CloseService();
            }
        }
 
        public ActivityTypeData Update(ActivityTypeData activityTypeData)
        {
            try
            {
                return ServiceInstance.Update(activityTypeData);
            }
            finally
            {
                CloseService();
            }
        }
        
        public void Delete(long id)
        {
            try
            {
                ServiceInstance.Delete(id);
            }
            finally
            {
                CloseService();
            }
        }

        public ActivityTypeData GetItem(long id)
        {
            try
            {
                return ServiceInstance.GetItem(id);
            }
            finally
            {
                CloseService();
            }
        }

        public List<ActivityTypeData> GetList(Criteria<ActivityTypeProperty> criteria)
        {
            try
            {
                // The local copy lets the ref call swap in another criteria instance without
                // replacing the caller's reference; only PagingInfo.TotalRecords is copied back.
                var tempCriteria = criteria;
                var result = ServiceInstance.GetListRef(ref tempCriteria);
                criteria.PagingInfo.TotalRecords = tempCriteria.PagingInfo.TotalRecords;
                return result;
            }
            finally
            {
                CloseService();
            }
        }

        List<ActivityTypeData> IActivityType.GetListRef(ref Criteria<ActivityTypeProperty> criteria)
        {
            // criteria is passed by value, so the caller's ref variable is never reassigned. The
            // caller still sees its PagingInfo.TotalRecords updated, because GetList writes it
            // onto the same instance.
            return GetList(criteria);
        }

        EkRequestInformation ICmsObject.RequestInformation
        {
            set
            {
                RequestInformation = value;
            }
            get
            {
                return RequestInformation;
            }
        }

    }
}
