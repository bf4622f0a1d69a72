/*
 * Command that lists the storage services of the subscription in
 * CloudServiceOperation.SubscriptionId; Validate accepts every call, and the reply goes to
 * OperationResponse.
 */
using System.Runtime.Serialization.Json;

namespace Jallavik.Cloud.Azure.ServiceManagement
{
    internal class ListStorageServicesCommmand: CloudServiceOperation
    {
        internal override bool Validate()
        {
            return true;
        }

        protected override void PerformOperation(IServiceManagement channel)
        {
            this.OperationResponse = channel.ListStorageServices(CloudServiceOperation.SubscriptionId);            
        }
    }
}
