/*
 * Loads the storage account and a dictionary of blob containers once per application domain, in a
 * static constructor. The account comes from the "DataConnectionString" setting or, failing that,
 * from the "StorageConnectionString" app setting. The default container is ensured first, then one
 * container per address in GlobalVariable.ResourceContainer. Any error during loading is caught,
 * leaving the fields as they stood at that point. Containers indexes the dictionary directly, so
 * an unknown address throws KeyNotFoundException.
 */
using Microsoft.WindowsAzure;
using Microsoft.WindowsAzure.StorageClient;

using System;
using System.Collections.Generic;
using System.Configuration;

namespace Jallavik.Cloud.Azure {
    internal static class CmsContainers {
        private static readonly Dictionary<string, CloudBlobContainer> _containers;
        private static readonly CloudStorageAccount _storageAccount;

        static CmsContainers() {
            // load blob container 
            try {
                try {
                    _storageAccount = CloudStorageAccount.FromConfigurationSetting("DataConnectionString");
                } catch {
                    _storageAccount = CloudStorageAccount.Parse(ConfigurationManager.AppSettings["StorageConnectionString"]);
                }
                CloudBlobClient cloudBlobClient = _storageAccount.CreateCloudBlobClient();
                AzureStorageHelper.CreateDefaultContainerIfNotExists(cloudBlobClient);
                _containers = new Dictionary<string, CloudBlobContainer>();
                foreach (string containerAddress in GlobalVariable.ResourceContainer) {
                    _containers.Add(containerAddress, AzureStorageHelper.CreateBlobContainer(cloudBlobClient, containerAddress));
                }
            } catch {
            }
        }

        internal static Microsoft.WindowsAzure.StorageClient.CloudBlobContainer Containers(String containerAddress) {
            return _containers[containerAddress];
        }

        internal static CloudStorageAccount StorageAccount {
            get { return _storageAccount; }
        }
    }
}
