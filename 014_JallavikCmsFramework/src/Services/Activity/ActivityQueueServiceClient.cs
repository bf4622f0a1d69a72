/*
 * Client-side proxy for the activity queue. It forwards Queue and Dequeue of ActivityData straight
 * to ServiceInstance for the ActivityQueueService.svc endpoint, and it exposes RequestInformation
 * to ICmsObject through the inherited member. Neither queue method calls CloseService, and any
 * exception from the service reaches the caller unchanged.
 */
using Microsoft.Practices.Unity;
using Jallavik.Cms;
using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.Services.Activity
{
    public class ActivityQueueServiceClient : ServiceClient<IActivityQueue>, IActivityQueue, ICmsQueue<ActivityData>, ICmsObject
    {
        [InjectionConstructor]
        public ActivityQueueServiceClient() : base("ActivityQueueService.svc") {}

        public ActivityQueueServiceClient(string authenticationToken) : base("ActivityQueueService.svc", authenticationToken) {}

        public void Queue(ActivityData item)
        {
            ServiceInstance.Queue(item);
        }

        public ActivityData Dequeue()
        {
            return ServiceInstance.Dequeue();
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
