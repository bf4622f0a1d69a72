/*
 * Command that regenerates a storage service's keys: Validate checks only KeyType, then
 * PerformOperation wraps KeyType in a RegenerateKeys body and sends it with the subscription and
 * storage service name, leaving the reply in OperationResponse.
 */
namespace Jallavik.Cloud.Azure.ServiceManagement
{
    internal class RegenerateStorageServiceKeysCommmand : CloudServiceOperation
    {
        internal override bool Validate()
        {
            return ValidateKeyType();
        }

        protected override void PerformOperation(IServiceManagement channel)
        {
            RegenerateKeys regenerateKeys = new RegenerateKeys() { KeyType = KeyType };

            OperationResponse = channel.RegenerateStorageServiceKeys(CloudServiceOperation.SubscriptionId, CloudServiceOperation.StorageServiceName, regenerateKeys);
        }
    }
}
