using System;

namespace Jallavik.Cloud.Common
{
    /// <summary>Provisions and inspects the cloud deployments of sites.</summary>
    public interface ICloudProvisioningService
    {
        /// <summary>The public DNS name of an Amazon stack's site (of its load balancer when it has several instances).</summary>
        string GetAmazonPublicDns(string StackName, string AccessKey, string SecretKey, int InstanceCount, string Location);

        /// <summary>Runs an Azure command for the request's first site; its progress comes through ProgressChanged.</summary>
        void RunAzureServiceCommand(CloudServiceRequest serviceArgs, CloudCommandType command);

        /// <summary>Runs an Amazon command for the request's stack; its progress comes through ProgressChanged.</summary>
        void RunAmazonServiceCommand(CloudServiceRequest serviceArgs, CloudCommandType CommandType);

        event EventHandler<CloudCommandProgressEventArgs> ProgressChanged;
    }

    /// <summary>
    /// Hands out the cloud provisioning service of the cloud assembly (Jallavik.Cloud.Azure), which
    /// serves both Azure and Amazon; it is created by its type name, as that assembly sits above
    /// this one.
    /// </summary>
    public class CloudProvisioningClient
    {
        private const string ProvisioningService = "Jallavik.Cloud.Azure.CloudProvisioningService";
        private readonly string _cloudName;
        private ICloudProvisioningService _provisioning;

        /// <param name="cloudName">The cloud the caller provisions on ("amazon" or "azure").</param>
        public CloudProvisioningClient(string cloudName)
        {
            _cloudName = cloudName;
        }

        public ICloudProvisioningService Provisioning
        {
            get
            {
                if (_provisioning == null)
                {
                    _provisioning = (ICloudProvisioningService)Activator.CreateInstance(BlobSyncClient.CloudType(ProvisioningService));
                }

                return _provisioning;
            }
        }
    }
}
