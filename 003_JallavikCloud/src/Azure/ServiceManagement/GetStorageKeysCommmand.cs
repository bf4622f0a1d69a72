/*
 * Command that fetches the keys of one storage service; Validate requires a storage service name,
 * and the reply is left in OperationResponse.
 */
namespace Jallavik.Cloud.Azure.ServiceManagement
{
    internal class GetStorageKeysCommmand : CloudServiceOperation
    {
        internal override bool Validate()
        {
            return ValidateStorageServiceName(true);
        }

        protected override void PerformOperation(IServiceManagement channel)
        {
            OperationResponse = channel.GetStorageKeys(CloudServiceOperation.SubscriptionId, CloudServiceOperation.StorageServiceName);
        }
    }
}
