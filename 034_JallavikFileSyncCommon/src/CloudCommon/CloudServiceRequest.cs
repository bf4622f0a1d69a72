using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Jallavik.Cloud.Common
{
    /// <summary>
    /// A cloud deployment request: the subscription, cloud service and storage of an Azure
    /// deployment with its web sites, or the Amazon arguments in ServiceArguments. A sync profile
    /// carries it, serialized, in its ExternalArgs.
    /// </summary>
    [XmlInclude(typeof(StorageAccount))]
    public class CloudServiceRequest
    {
        public string SubscriptionID { get; set; }
        public string CloudServiceName { get; set; }
        public string AffinityGroupName { get; set; }
        public string DeploymentLocation { get; set; }
        public string DeploymentSlot { get; set; }
        public string DeploymentLabel { get; set; }
        public string DeploymentStatus { get; set; }
        public int InstanceCount { get; set; }
        public string WebVMSize { get; set; }
        public string WorkerVMSize { get; set; }
        public string CMSVersion { get; set; }
        public bool CreatePackage { get; set; }
        public string PackageFileName { get; set; }
        public string PackageLocation { get; set; }
        public string CloudConfigFile { get; set; }
        public string ConfigFileLocation { get; set; }
        public string LocalDeploymentDirectory { get; set; }
        public string LocalDeploymentRootDirectory { get; set; }
        public string StorageAccountID { get; set; }
        public string StorageAccountKey { get; set; }
        public string CDNEndpoint { get; set; }

        /// <summary>"azure" or "amazon": the cloud whose blob containers hold the site's files.</summary>
        public string ContainerConfigName { get; set; }

        /// <summary>What a delete command removes.</summary>
        public DeleteOptions DeleteOptions { get; set; }

        public List<SiteInfo> WebSites { get; set; }

        /// <summary>The Amazon deployment's arguments.</summary>
        public ServiceArguments ServiceArguments { get; set; }
    }

    /// <summary>A request that names the storage account it works on.</summary>
    public class StorageAccount : CloudServiceRequest
    {
    }

    /// <summary>One CMS site of a cloud deployment.</summary>
    public class SiteInfo
    {
        public string LocalSitePath { get; set; }
        public string ContainerAddress { get; set; }
        public string ConnectionString { get; set; }
        public string CachingConfiguration { get; set; }
        public bool CreateDatabase { get; set; }
        public string DatabaseServer { get; set; }
        public string DatabaseName { get; set; }
        public string DatabaseUser { get; set; }
        public string DatabasePassword { get; set; }
        public int DatabaseSize { get; set; }
        public string LicenseKey { get; set; }
        public string HostHeader { get; set; }
        public int Port { get; set; }
        public bool IsHttps { get; set; }
        public string SSLCertThumbprint { get; set; }
    }

    /// <summary>The arguments of an Amazon deployment.</summary>
    public class ServiceArguments
    {
        public string AccessKey { get; set; }
        public string SecretKey { get; set; }
        public string CommonBucketName { get; set; }
        public ComputeArguments ComputeArguments { get; set; }
        public DatabaseArguments DatabaseArguments { get; set; }
        public StorageArguments StorageArguments { get; set; }
        public CDNArguments CDNArguments { get; set; }
    }

    /// <summary>The stack (named Name) and its instances.</summary>
    public class ComputeArguments
    {
        public string Name { get; set; }
        public string Location { get; set; }
        public string LicenseKey { get; set; }
        public string IntanceType { get; set; }
        public int InstanceCount { get; set; }
        public int PreviousInstanceCount { get; set; }
        public int AutoScalingInstanceMaxCount { get; set; }
        public bool CreateKeyPair { get; set; }
        public KeyPairArguments KeyPair { get; set; }
        public bool CreateSecurityGroup { get; set; }
        public SecurityGroupArguments SecurityGroup { get; set; }
    }

    public class KeyPairArguments
    {
        public string KeyName { get; set; }
    }

    public class SecurityGroupArguments
    {
        public string GroupName { get; set; }
    }

    /// <summary>The database instance and the CMS database on it.</summary>
    public class DatabaseArguments
    {
        public bool CreateServer { get; set; }
        public string DBInstanceIdentifier { get; set; }
        public string DBInstanceClass { get; set; }
        public string Engine { get; set; }
        public string EngineVersion { get; set; }
        public int AllocatedStorage { get; set; }
        public int Port { get; set; }
        public string EndPoint { get; set; }
        public string DatabaseName { get; set; }
        public string MasterUsername { get; set; }
        public string MasterUserPassword { get; set; }
        public bool SkipFinalSnapshot { get; set; }
    }

    public class StorageArguments
    {
        public string BucketName { get; set; }
    }

    public class CDNArguments
    {
        public bool EnableCDN { get; set; }
        public bool CreateCloudFrontDistribution { get; set; }
    }

    /// <summary>A hosted site's entry in hostedsiteconfiguration.xml.</summary>
    public class HostedSiteConfiguration
    {
        public string SiteName { get; set; }
        public string StackName { get; set; }
        public bool EnableCDN { get; set; }
    }

    /// <summary>What a delete command removes, as flags.</summary>
    [Flags]
    public enum DeleteOptions
    {
        None = 0,
        CloudFormationStack = 1,
        StorageContainers = 2,
        ManagedSQLDatabase = 4,
        ManagedDatabaseServer = 8,
    }

    /// <summary>The Azure provisioning's names of the delete options.</summary>
    public static class CloudResourceDeleteType
    {
        /// <summary>The deployment and its cloud service.</summary>
        public const DeleteOptions ResourceGroup = DeleteOptions.CloudFormationStack;
        public const DeleteOptions DefaultContainer = DeleteOptions.StorageContainers;
        public const DeleteOptions Database = DeleteOptions.ManagedSQLDatabase;
    }
}
