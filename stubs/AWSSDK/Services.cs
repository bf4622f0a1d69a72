// Stand-in for the AWS SDK for .NET 1.x (AWSSDK.dll): the EC2, CloudFormation, Elastic Load
// Balancing and RDS clients with the requests and responses the project's deployment code calls.
// These services command other machines, are not here and have no served package that fits, so
// each client is plain: every call stops at the client and answers with the service's exception
// that the endpoint cannot be reached from here.
using System;
using System.Collections.Generic;
using System.Net;
using Amazon.CloudFormation;
using Amazon.CloudFormation.Model;
using Amazon.EC2;
using Amazon.EC2.Model;
using Amazon.ElasticLoadBalancing;
using Amazon.ElasticLoadBalancing.Model;
using Amazon.RDS;
using Amazon.RDS.Model;

namespace Amazon
{
    public static partial class AWSClientFactory
    {
        public static AmazonEC2 CreateAmazonEC2Client(string awsAccessKey, string awsSecretAccessKey)
        {
            return new AmazonEC2Client(awsAccessKey, awsSecretAccessKey, new AmazonEC2Config());
        }

        public static AmazonEC2 CreateAmazonEC2Client(string awsAccessKey, string awsSecretAccessKey, AmazonEC2Config config)
        {
            return new AmazonEC2Client(awsAccessKey, awsSecretAccessKey, config);
        }

        public static AmazonCloudFormation CreateAmazonCloudFormationClient(string awsAccessKey, string awsSecretAccessKey)
        {
            return new AmazonCloudFormationClient(awsAccessKey, awsSecretAccessKey, new AmazonCloudFormationConfig());
        }

        public static AmazonCloudFormation CreateAmazonCloudFormationClient(string awsAccessKey, string awsSecretAccessKey, AmazonCloudFormationConfig config)
        {
            return new AmazonCloudFormationClient(awsAccessKey, awsSecretAccessKey, config);
        }

        public static AmazonElasticLoadBalancing CreateAmazonElasticLoadBalancingClient(string awsAccessKey, string awsSecretAccessKey)
        {
            return new AmazonElasticLoadBalancingClient(awsAccessKey, awsSecretAccessKey, new AmazonElasticLoadBalancingConfig());
        }

        public static AmazonElasticLoadBalancing CreateAmazonElasticLoadBalancingClient(string awsAccessKey, string awsSecretAccessKey, AmazonElasticLoadBalancingConfig config)
        {
            return new AmazonElasticLoadBalancingClient(awsAccessKey, awsSecretAccessKey, config);
        }

        public static AmazonRDS CreateAmazonRDSClient(string awsAccessKey, string awsSecretAccessKey)
        {
            return new AmazonRDSClient(awsAccessKey, awsSecretAccessKey, new AmazonRDSConfig());
        }

        public static AmazonRDS CreateAmazonRDSClient(string awsAccessKey, string awsSecretAccessKey, AmazonRDSConfig config)
        {
            return new AmazonRDSClient(awsAccessKey, awsSecretAccessKey, config);
        }
    }

    /// <summary>The base of a service client of this stand-in: its keys and endpoint, and the answer that the endpoint is out of reach.</summary>
    public abstract class UnreachableServiceClient : IDisposable
    {
        /// <summary>
        /// The keys are only stored here and no call reads them, whereas the real clients use them
        /// to sign each request sent to ServiceURL.
        /// </summary>
        protected UnreachableServiceClient(string awsAccessKey, string awsSecretAccessKey, string serviceUrl)
        {
            AccessKey = awsAccessKey;
            SecretKey = awsSecretAccessKey;
            ServiceURL = serviceUrl;
        }

        protected string AccessKey { get; private set; }
        protected string SecretKey { get; private set; }
        public string ServiceURL { get; private set; }

        protected string UnreachableMessage
        {
            get { return string.Format("The service at {0} cannot be reached from this machine.", ServiceURL); }
        }

        public void Dispose()
        {
        }
    }
}

namespace Amazon.EC2
{
    public class AmazonEC2Config
    {
        public AmazonEC2Config() { ServiceURL = "https://ec2.amazonaws.com"; }
        public string ServiceURL { get; set; }
    }

    [Serializable]
    public class AmazonEC2Exception : Exception
    {
        public AmazonEC2Exception(string message, HttpStatusCode statusCode, string errorCode) : base(message)
        {
            StatusCode = statusCode;
            ErrorCode = errorCode;
        }

        public HttpStatusCode StatusCode { get; private set; }
        public string ErrorCode { get; private set; }
    }

    public interface AmazonEC2 : IDisposable
    {
        DescribeKeyPairsResponse DescribeKeyPairs(DescribeKeyPairsRequest request);
        CreateKeyPairResponse CreateKeyPair(CreateKeyPairRequest request);
        DeleteKeyPairResponse DeleteKeyPair(DeleteKeyPairRequest request);
        DescribeSecurityGroupsResponse DescribeSecurityGroups(DescribeSecurityGroupsRequest request);
        DescribeInstancesResponse DescribeInstances(DescribeInstancesRequest request);
        RebootInstancesResponse RebootInstances(RebootInstancesRequest request);
        StartInstancesResponse StartInstances(StartInstancesRequest request);
        StopInstancesResponse StopInstances(StopInstancesRequest request);
        AssociateAddressResponse AssociateAddress(AssociateAddressRequest request);
        DescribeAddressesResponse DescribeAddresses(DescribeAddressesRequest request);
        DescribeImagesResponse DescribeImages(DescribeImagesRequest request);
    }

    public class AmazonEC2Client : UnreachableServiceClient, AmazonEC2
    {
        public AmazonEC2Client(string awsAccessKey, string awsSecretAccessKey, AmazonEC2Config config)
            : base(awsAccessKey, awsSecretAccessKey, config.ServiceURL)
        {
        }

        private AmazonEC2Exception Unreachable()
        {
            // Every EC2 call gets this same exception, status 503 ServiceUnavailable with error
            // code Unavailable, whatever the request holds; the real client's exceptions carry the
            // status and error code that the service actually answered with.
            return new AmazonEC2Exception(UnreachableMessage, HttpStatusCode.ServiceUnavailable, "Unavailable");
        }

        /// <summary>
        /// Each request argument is ignored and no response object is ever built, whereas the real
        /// client sends the request and returns the parsed response.
        /// </summary>
        public DescribeKeyPairsResponse DescribeKeyPairs(DescribeKeyPairsRequest request) { throw Unreachable(); }
        public CreateKeyPairResponse CreateKeyPair(CreateKeyPairRequest request) { throw Unreachable(); }
        public DeleteKeyPairResponse DeleteKeyPair(DeleteKeyPairRequest request) { throw Unreachable(); }
        public DescribeSecurityGroupsResponse DescribeSecurityGroups(DescribeSecurityGroupsRequest request) { throw Unreachable(); }
        public DescribeInstancesResponse DescribeInstances(DescribeInstancesRequest request) { throw Unreachable(); }
        public RebootInstancesResponse RebootInstances(RebootInstancesRequest request) { throw Unreachable(); }
        public StartInstancesResponse StartInstances(StartInstancesRequest request) { throw Unreachable(); }
        public StopInstancesResponse StopInstances(StopInstancesRequest request) { throw Unreachable(); }
        public AssociateAddressResponse AssociateAddress(AssociateAddressRequest request) { throw Unreachable(); }
        public DescribeAddressesResponse DescribeAddresses(DescribeAddressesRequest request) { throw Unreachable(); }
        public DescribeImagesResponse DescribeImages(DescribeImagesRequest request) { throw Unreachable(); }
    }
}

namespace Amazon.EC2.Model
{
    public class Filter
    {
        public string Name { get; set; }
        public List<string> Value { get; set; }
    }

    public class KeyPair
    {
        public string KeyFingerprint { get; set; }
        public string KeyMaterial { get; set; }
        public string KeyName { get; set; }
    }

    public class DescribeKeyPairsRequest { public List<string> KeyName { get; set; } }
    public class DescribeKeyPairsResult { public List<KeyPair> KeyPair { get; set; } }
    public class DescribeKeyPairsResponse { public DescribeKeyPairsResult DescribeKeyPairsResult { get; set; } }
    public class CreateKeyPairRequest { public string KeyName { get; set; } }
    public class CreateKeyPairResult { public KeyPair KeyPair { get; set; } }
    public class CreateKeyPairResponse { public CreateKeyPairResult CreateKeyPairResult { get; set; } }
    public class DeleteKeyPairRequest { public string KeyName { get; set; } }
    public class DeleteKeyPairResponse { }

    public class UserIdGroupPair
    {
        public string GroupId { get; set; }
        public string GroupName { get; set; }
        public string UserId { get; set; }
    }

    public class IpPermission
    {
        public string IpProtocol { get; set; }
        public int FromPort { get; set; }
        public int ToPort { get; set; }
        public List<string> IpRange { get; set; }
        public List<UserIdGroupPair> UserIdGroupPair { get; set; }
    }

    public class Tag
    {
        public string Key { get; set; }
        public string Value { get; set; }
    }

    public class SecurityGroup
    {
        public string GroupId { get; set; }
        public string GroupName { get; set; }
        public string GroupDescription { get; set; }
        public string OwnerId { get; set; }
        public string VpcId { get; set; }
        public List<IpPermission> IpPermission { get; set; }
        public List<IpPermission> IpPermissionsEgress { get; set; }
        public List<Tag> Tag { get; set; }
    }

    public class DescribeSecurityGroupsRequest { public List<string> GroupName { get; set; } }
    public class DescribeSecurityGroupsResult { public List<SecurityGroup> SecurityGroup { get; set; } }
    public class DescribeSecurityGroupsResponse { public DescribeSecurityGroupsResult DescribeSecurityGroupsResult { get; set; } }

    public class InstanceState
    {
        public int Code { get; set; }
        public string Name { get; set; }
    }

    public class RunningInstance
    {
        public string InstanceId { get; set; }
        public InstanceState InstanceState { get; set; }
        public string PublicDnsName { get; set; }
        public string ClientToken { get; set; }
    }

    public class Reservation { public List<RunningInstance> RunningInstance { get; set; } }

    public class DescribeInstancesRequest
    {
        public List<string> InstanceId { get; set; }
        public List<Filter> Filter { get; set; }
    }

    public class DescribeInstancesResult { public List<Reservation> Reservation { get; set; } }
    public class DescribeInstancesResponse { public DescribeInstancesResult DescribeInstancesResult { get; set; } }
    public class RebootInstancesRequest { public List<string> InstanceId { get; set; } }
    public class RebootInstancesResponse { }
    public class StartInstancesRequest { public List<string> InstanceId { get; set; } }
    public class StartInstancesResponse { }

    public class StopInstancesRequest
    {
        public List<string> InstanceId { get; set; }
        public bool Force { get; set; }
    }

    public class StopInstancesResponse { }

    public class AssociateAddressRequest
    {
        public string InstanceId { get; set; }
        public string PublicIp { get; set; }
    }

    public class AssociateAddressResponse { }
    public class DescribeAddressesRequest { }
    public class DescribeAddressesResponse { }
    public class Image { public string ImageId { get; set; } }

    public class DescribeImagesRequest
    {
        public List<Filter> Filter { get; set; }
        public List<string> Owner { get; set; }
    }

    public class DescribeImagesResult { public List<Image> Image { get; set; } }
    public class DescribeImagesResponse { public DescribeImagesResult DescribeImagesResult { get; set; } }
}

namespace Amazon.CloudFormation
{
    public class AmazonCloudFormationConfig
    {
        public AmazonCloudFormationConfig() { ServiceURL = "https://cloudformation.us-east-1.amazonaws.com"; }
        public string ServiceURL { get; set; }
    }

    [Serializable]
    public class AmazonCloudFormationException : Exception
    {
        public AmazonCloudFormationException(string message, HttpStatusCode statusCode, string errorCode) : base(message)
        {
            StatusCode = statusCode;
            ErrorCode = errorCode;
        }

        public HttpStatusCode StatusCode { get; private set; }
        public string ErrorCode { get; private set; }
    }

    public interface AmazonCloudFormation : IDisposable
    {
        DescribeStacksResponse DescribeStacks(DescribeStacksRequest request);
        DescribeStackEventsResponse DescribeStackEvents(DescribeStackEventsRequest request);
        CreateStackResponse CreateStack(CreateStackRequest request);
        UpdateStackResponse UpdateStack(UpdateStackRequest request);
        DeleteStackResponse DeleteStack(DeleteStackRequest request);
    }

    public class AmazonCloudFormationClient : UnreachableServiceClient, AmazonCloudFormation
    {
        public AmazonCloudFormationClient(string awsAccessKey, string awsSecretAccessKey, AmazonCloudFormationConfig config)
            : base(awsAccessKey, awsSecretAccessKey, config.ServiceURL)
        {
        }

        private AmazonCloudFormationException Unreachable()
        {
            // As with EC2, every CloudFormation call ends in this fixed 503 exception with error
            // code Unavailable, never a stack, event or error from the service.
            return new AmazonCloudFormationException(UnreachableMessage, HttpStatusCode.ServiceUnavailable, "Unavailable");
        }

        public DescribeStacksResponse DescribeStacks(DescribeStacksRequest request) { throw Unreachable(); }
        public DescribeStackEventsResponse DescribeStackEvents(DescribeStackEventsRequest request) { throw Unreachable(); }
        public CreateStackResponse CreateStack(CreateStackRequest request) { throw Unreachable(); }
        public UpdateStackResponse UpdateStack(UpdateStackRequest request) { throw Unreachable(); }
        public DeleteStackResponse DeleteStack(DeleteStackRequest request) { throw Unreachable(); }
    }
}

namespace Amazon.CloudFormation.Model
{
    public class Output
    {
        public string OutputKey { get; set; }
        public string OutputValue { get; set; }
    }

    public class Stack
    {
        public string StackName { get; set; }
        public string StackStatus { get; set; }
        public List<Output> Outputs { get; set; }
    }

    public class Parameter
    {
        public string ParameterKey { get; set; }
        public string ParameterValue { get; set; }
    }

    public class DescribeStacksRequest { public string StackName { get; set; } }
    public class DescribeStacksResult { public List<Stack> Stacks { get; set; } }
    public class DescribeStacksResponse { public DescribeStacksResult DescribeStacksResult { get; set; } }

    public class StackEvent
    {
        public string EventId { get; set; }
        public string LogicalResourceId { get; set; }
        public string ResourceStatus { get; set; }
        public string ResourceType { get; set; }
        public DateTime Timestamp { get; set; }
    }

    public class DescribeStackEventsRequest { public string StackName { get; set; } }
    public class DescribeStackEventsResult { public List<StackEvent> StackEvents { get; set; } }
    public class DescribeStackEventsResponse { public DescribeStackEventsResult DescribeStackEventsResult { get; set; } }

    public class CreateStackRequest
    {
        public string StackName { get; set; }
        public string TemplateBody { get; set; }
        public bool DisableRollback { get; set; }
        public List<string> Capabilities { get; set; }
        public List<Parameter> Parameters { get; set; }
    }

    public class CreateStackResponse { }

    public class UpdateStackRequest
    {
        public string StackName { get; set; }
        public string TemplateBody { get; set; }
        public List<string> Capabilities { get; set; }
        public List<Parameter> Parameters { get; set; }
    }

    public class UpdateStackResponse { }
    public class DeleteStackRequest { public string StackName { get; set; } }
    public class DeleteStackResponse { }
}

namespace Amazon.ElasticLoadBalancing
{
    public class AmazonElasticLoadBalancingConfig
    {
        public AmazonElasticLoadBalancingConfig() { ServiceURL = "https://elasticloadbalancing.us-east-1.amazonaws.com"; }
        public string ServiceURL { get; set; }
    }

    [Serializable]
    public class AmazonElasticLoadBalancingException : Exception
    {
        public AmazonElasticLoadBalancingException(string message, HttpStatusCode statusCode, string errorCode) : base(message)
        {
            StatusCode = statusCode;
            ErrorCode = errorCode;
        }

        public HttpStatusCode StatusCode { get; private set; }
        public string ErrorCode { get; private set; }
    }

    public interface AmazonElasticLoadBalancing : IDisposable
    {
        DescribeLoadBalancersResponse DescribeLoadBalancers(DescribeLoadBalancersRequest request);
    }

    public class AmazonElasticLoadBalancingClient : UnreachableServiceClient, AmazonElasticLoadBalancing
    {
        public AmazonElasticLoadBalancingClient(string awsAccessKey, string awsSecretAccessKey, AmazonElasticLoadBalancingConfig config)
            : base(awsAccessKey, awsSecretAccessKey, config.ServiceURL)
        {
        }

        public DescribeLoadBalancersResponse DescribeLoadBalancers(DescribeLoadBalancersRequest request)
        {
            // This builds the same fixed 503 Unavailable exception as the other clients, and it
            // ignores the request, including its load balancer names.
            throw new AmazonElasticLoadBalancingException(UnreachableMessage, HttpStatusCode.ServiceUnavailable, "Unavailable");
        }
    }
}

namespace Amazon.ElasticLoadBalancing.Model
{
    public class Instance { public string InstanceId { get; set; } }
    public class LoadBalancerDescription { public List<Instance> Instances { get; set; } }
    public class DescribeLoadBalancersRequest { public List<string> LoadBalancerNames { get; set; } }
    public class DescribeLoadBalancersResult { public List<LoadBalancerDescription> LoadBalancerDescriptions { get; set; } }
    public class DescribeLoadBalancersResponse { public DescribeLoadBalancersResult DescribeLoadBalancersResult { get; set; } }
}

namespace Amazon.RDS
{
    public class AmazonRDSConfig
    {
        public AmazonRDSConfig() { ServiceURL = "https://rds.amazonaws.com"; }
        public string ServiceURL { get; set; }
    }

    [Serializable]
    public class AmazonRDSException : Exception
    {
        public AmazonRDSException(string message, HttpStatusCode statusCode, string errorCode) : base(message)
        {
            StatusCode = statusCode;
            ErrorCode = errorCode;
        }

        public HttpStatusCode StatusCode { get; private set; }
        public string ErrorCode { get; private set; }
    }

    public interface AmazonRDS : IDisposable
    {
        DescribeDBInstancesResponse DescribeDBInstances(DescribeDBInstancesRequest request);
        CreateDBInstanceResponse CreateDBInstance(CreateDBInstanceRequest request);
        DeleteDBInstanceResponse DeleteDBInstance(DeleteDBInstanceRequest request);
    }

    public class AmazonRDSClient : UnreachableServiceClient, AmazonRDS
    {
        public AmazonRDSClient(string awsAccessKey, string awsSecretAccessKey, AmazonRDSConfig config)
            : base(awsAccessKey, awsSecretAccessKey, config.ServiceURL)
        {
        }

        private AmazonRDSException Unreachable()
        {
            // RDS calls end here too, so CreateDBInstance and DeleteDBInstance never start or
            // remove a database instance, unlike the real client.
            return new AmazonRDSException(UnreachableMessage, HttpStatusCode.ServiceUnavailable, "Unavailable");
        }

        public DescribeDBInstancesResponse DescribeDBInstances(DescribeDBInstancesRequest request) { throw Unreachable(); }
        public CreateDBInstanceResponse CreateDBInstance(CreateDBInstanceRequest request) { throw Unreachable(); }
        public DeleteDBInstanceResponse DeleteDBInstance(DeleteDBInstanceRequest request) { throw Unreachable(); }
    }
}

namespace Amazon.RDS.Model
{
    public class DBParameterGroupStatus
    {
        public string DBParameterGroupName { get; set; }
        public string ParameterApplyStatus { get; set; }
    }

    public class DBSecurityGroupMembership
    {
        public string DBSecurityGroupName { get; set; }
        public string Status { get; set; }
    }

    public class AvailabilityZone { public string Name { get; set; } }

    public class Subnet
    {
        public AvailabilityZone SubnetAvailabilityZone { get; set; }
        public string SubnetIdentifier { get; set; }
        public string SubnetStatus { get; set; }
    }

    public class DBSubnetGroup
    {
        public string DBSubnetGroupDescription { get; set; }
        public string DBSubnetGroupName { get; set; }
        public string SubnetGroupStatus { get; set; }
        public List<Subnet> Subnets { get; set; }
        public string VpcId { get; set; }
    }

    public class Endpoint
    {
        public string Address { get; set; }
        public int Port { get; set; }
    }

    public class PendingModifiedValues
    {
        public int AllocatedStorage { get; set; }
        public int BackupRetentionPeriod { get; set; }
        public string DBInstanceClass { get; set; }
        public string EngineVersion { get; set; }
        public string MasterUserPassword { get; set; }
        public bool MultiAZ { get; set; }
        public int Port { get; set; }
    }

    public class DBInstance
    {
        public int AllocatedStorage { get; set; }
        public bool AutoMinorVersionUpgrade { get; set; }
        public string AvailabilityZone { get; set; }
        public int BackupRetentionPeriod { get; set; }
        public string DBInstanceClass { get; set; }
        public string DBInstanceIdentifier { get; set; }
        public string DBInstanceStatus { get; set; }
        public string DBName { get; set; }
        public List<DBParameterGroupStatus> DBParameterGroups { get; set; }
        public List<DBSecurityGroupMembership> DBSecurityGroups { get; set; }
        public DBSubnetGroup DBSubnetGroup { get; set; }
        public Endpoint Endpoint { get; set; }
        public string Engine { get; set; }
        public string EngineVersion { get; set; }
        public DateTime InstanceCreateTime { get; set; }
        public DateTime LatestRestorableTime { get; set; }
        public string LicenseModel { get; set; }
        public string MasterUsername { get; set; }
        public bool MultiAZ { get; set; }
        public PendingModifiedValues PendingModifiedValues { get; set; }
        public string PreferredBackupWindow { get; set; }
        public string PreferredMaintenanceWindow { get; set; }
        public List<string> ReadReplicaDBInstanceIdentifiers { get; set; }
        public string ReadReplicaSourceDBInstanceIdentifier { get; set; }
    }

    public class DescribeDBInstancesRequest { public string DBInstanceIdentifier { get; set; } }
    public class DescribeDBInstancesResult { public List<DBInstance> DBInstances { get; set; } }
    public class DescribeDBInstancesResponse { public DescribeDBInstancesResult DescribeDBInstancesResult { get; set; } }

    public class CreateDBInstanceRequest
    {
        public string Engine { get; set; }
        public string EngineVersion { get; set; }
        public string MasterUsername { get; set; }
        public string MasterUserPassword { get; set; }
        public int AllocatedStorage { get; set; }
        public string DBInstanceIdentifier { get; set; }
        public string DBInstanceClass { get; set; }
        public int Port { get; set; }
        public string LicenseModel { get; set; }
    }

    public class CreateDBInstanceResult { public DBInstance DBInstance { get; set; } }
    public class CreateDBInstanceResponse { public CreateDBInstanceResult CreateDBInstanceResult { get; set; } }

    public class DeleteDBInstanceRequest
    {
        public string DBInstanceIdentifier { get; set; }
        public bool SkipFinalSnapshot { get; set; }
    }

    public class DeleteDBInstanceResponse { }
}
