/*
 * Public entry point that fills the shared settings from a request and then runs the subscription
 * lookup. The command reads those static settings, so the constructor must run before
 * GetSubscription.
 */
using Jallavik.Cloud.Common;

namespace Jallavik.Cloud.Azure.ServiceManagement
{
    public class SubscriptionManager : CommandParameter
    {
        public SubscriptionManager(CloudServiceRequest param) : base(param) {}

        public Subscription GetSubscription()
        {
            var getSubscriptionCommand = new GetSubscriptionCommand();
            getSubscriptionCommand.Run();
            // Null when Run returned early after failed validation, or when the response is not a
            // Subscription. Exceptions from Run propagate to the caller.
            var subscription = getSubscriptionCommand.OperationResponse as Subscription;

            return subscription;
        }
    }
}
