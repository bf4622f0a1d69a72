/*
 * Fetches the subscription details for the configured subscription id. Validate always returns
 * true, so Run needs only a subscription id and a matching certificate.
 */
namespace Jallavik.Cloud.Azure.ServiceManagement
{
    internal class GetSubscriptionCommand : CloudServiceOperation
    {
        internal override bool Validate()
        {
            return true;
        }

        /// <summary>
        /// Stores the service's reply in OperationResponse for the caller to cast.
        /// </summary>
        protected override void PerformOperation(IServiceManagement channel)
        {
            OperationResponse = channel.GetSubscription(SubscriptionId);
        }
    }
}
