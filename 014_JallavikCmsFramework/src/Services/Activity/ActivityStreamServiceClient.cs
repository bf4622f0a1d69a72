/*
 * Client-side proxy for activity streams on ActivityStreamService.svc. It reads a user's stream
 * and pushes an activity into one user's stream, into its streams, or into all streams. Every
 * member forwards straight to ServiceInstance without calling CloseService. The two
 * GetUserActivityStream overloads, one public and one explicit, make the same service call.
 * SendActivityToStreams accepts either an activity id or the activity data.
 */
using System.Collections.Generic;
using Microsoft.Practices.Unity;
using Jallavik.Cms;
using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.Services.Activity
{
    public class ActivityStreamServiceClient : ServiceClient<IActivityStream>, IActivityStream, ICmsObject
    {
        [InjectionConstructor]
        public ActivityStreamServiceClient() : base("ActivityStreamService.svc") {}

        public ActivityStreamServiceClient(string authenticationToken) : base("ActivityStreamService.svc", authenticationToken) {}

        public List<ActivityData> GetUserActivityStream(ActivityCriteria criteria, long userId)
        {
            // ActivityCriteria is usable with the as operator against Criteria<ActivityProperty>
            // elsewhere, so it derives from that type. The same object goes to the service, and no
            // total record count is copied back here.
            return ServiceInstance.GetUserActivityStream(criteria, userId);
        }

        List<ActivityData> IActivityStream.GetUserActivityStream(Criteria<ActivityProperty> criteria, long userId)
        {
            return ServiceInstance.GetUserActivityStream(criteria, userId);
        }

        public void SendActivityToAllStreams(long activityId)
        {
            ServiceInstance.SendActivityToAllStreams(activityId);
        }

        public void SendActivityToStreams(long activityId)
        {
            ServiceInstance.SendActivityToStreams(activityId);
        }

        public void SendActivityToStreams(ActivityData activity)
        {
            ServiceInstance.SendActivityToStreams(activity);
        }

        public void SendActivityToUsersStream(long activityId, long userId)
        {
            ServiceInstance.SendActivityToUsersStream(activityId, userId);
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
