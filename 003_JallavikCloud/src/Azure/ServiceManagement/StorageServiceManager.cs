/*
 * Entry point for storage service calls: each method creates a fresh command, runs it, and casts
 * its OperationResponse to the expected type. The request passed to the constructor goes only to
 * the CommandParameter base, and the commands read subscription and storage names from
 * CloudServiceOperation's static members. Because the casts use "as", a response of another type
 * yields null rather than an exception, so callers must check for null.
 */
using System.Runtime.Serialization.Json;
using Jallavik.Cloud.Common;

namespace Jallavik.Cloud.Azure.ServiceManagement
{
    public class StorageServiceManager : CommandParameter
    {
        public StorageServiceManager(CloudServiceRequest param)
            : base(param)
        {
        }
        
        public StorageServiceList ListStorageServices()
        {
            ListStorageServicesCommmand listStorageServicesCommmand = new ListStorageServicesCommmand();
            listStorageServicesCommmand.Run();

            return listStorageServicesCommmand.OperationResponse as StorageServiceList;
        }

        public StorageService RegenerateStorageServiceKeys()
        {
            RegenerateStorageServiceKeysCommmand regenerateStorageServiceKeysCommmand = new RegenerateStorageServiceKeysCommmand();
            regenerateStorageServiceKeysCommmand.Run();

            return regenerateStorageServiceKeysCommmand.OperationResponse as StorageService;
        }

        public StorageService GetStorageKeys()
        {
            GetStorageKeysCommmand getStorageKeysCommmand = new GetStorageKeysCommmand();
            getStorageKeysCommmand.Run();

            return getStorageKeysCommmand.OperationResponse as StorageService;
        }
    }
}
