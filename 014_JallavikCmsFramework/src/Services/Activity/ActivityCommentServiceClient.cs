/*
 * Client-side proxy for activity comments. Each operation forwards to ServiceInstance, which comes
 * from the ServiceClient<IActivityComment> base bound to ActivityCommentService.svc. Each
 * operation also calls CloseService in a finally block, so it runs whether the call returns or
 * throws. Add writes the returned Id back onto the caller's object. The public GetList uses the
 * service's by-ref list call and copies the total record count back onto the caller's PagingInfo;
 * the explicit IActivityComment.GetList sends ActivityCommentCriteria down that same path.
 */
using System.Collections.Generic;
using System.ServiceModel;
using Microsoft.Practices.Unity;
using Jallavik.Cms;
using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.Services.Activity
{
    public class ActivityCommentServiceClient : ServiceClient<IActivityComment>, IActivityComment, ICmsObject
    {
        /// <summary>
        /// Unity builds this type through the constructor marked InjectionConstructor, so
        /// container-created clients use the overload that passes no authentication token.
        /// </summary>
        [InjectionConstructor]
        public ActivityCommentServiceClient() : base("ActivityCommentService.svc") {}

        public ActivityCommentServiceClient(string authenticationToken) : base("ActivityCommentService.svc", authenticationToken) {}

        public ActivityCommentData Add(ActivityCommentData activitycommentData)
        {
            try
            {
                var tempActivityCommentData = ServiceInstance.Add(activitycommentData);
                // The returned object need not be the argument, so its Id is copied back. If the
                // service returns Id 42, the argument's Id also becomes 42, and a caller who
                // ignores the return value still sees the key.
                activitycommentData.Id = tempActivityCommentData.Id;
                return tempActivityCommentData;
            }
            finally
            {
                CloseService();
            }           
        }
 
        public ActivityCommentData Update(ActivityCommentData activitycommentData)
        {
            try
            {
                return ServiceInstance.Update(activitycommentData);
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

        public ActivityCommentData GetItem(long id)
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

        public List<ActivityCommentData> GetList(ActivityCommentCriteria criteria)
        {
            try
            {
                // A ref argument must be a variable of exactly the parameter's type, so the
                // criteria is first held in a Criteria<ActivityCommentProperty> local.
                var tmpCriteria = (Criteria<ActivityCommentProperty>)criteria;
                var result = ServiceInstance.GetListRef(ref tmpCriteria);
                // The service may hand back a different criteria instance. Only its total record
                // count reaches the caller's PagingInfo, which must therefore be non-null; other
                // changes stay in the local.
                criteria.PagingInfo.TotalRecords = tmpCriteria.PagingInfo.TotalRecords;

                return result;
            }
            finally
            {
                CloseService();
            }
        }

        List<ActivityCommentData> IActivityComment.GetList(Criteria<ActivityCommentProperty> criteria)
        {
            // An ActivityCommentCriteria goes through GetList; any other Criteria goes to the service as is.
            var commentCriteria = criteria as ActivityCommentCriteria;
            if (commentCriteria != null)
            {
                return GetList(commentCriteria);
            }
            try
            {
                return ServiceInstance.GetList(criteria);
            }
            finally
            {
                CloseService();
            }
        }

        List<ActivityCommentData> IActivityComment.GetListRef(ref Criteria<ActivityCommentProperty> criteria)    
        {
            // The ref argument receives the criteria instance handed back by the service.
            try
            {
                return ServiceInstance.GetListRef(ref criteria);
            }
            finally
            {
                CloseService();
            }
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
