/*
 * Manages a site hosted on EC2 through CloudFormation, EC2 and Elastic Load Balancing. It builds a
 * stack template by filling tokens in resource strings, sends create, update and delete requests
 * for stacks, and reads back stack status, events, public DNS names and instance states. Service
 * clients are created on first use from the credentials and location given to the public
 * constructor and are then reused by every call; the internal constructor injects ready clients
 * instead. StackTemplateBody picks a mode and calls CombinedTemplateBody, which draws its values
 * from the arguments, from appSettings and from per-region AMI lookups in GetAmazonMachineId. Most
 * lookups find instances either through the stack-name tag CloudFormation puts on its resources or
 * through the load balancer named in the stack's first output.
 */
using Amazon;
using Amazon.CloudFormation;
using Amazon.CloudFormation.Model;
using Amazon.EC2;
using Amazon.EC2.Model;
using Amazon.ElasticLoadBalancing;
using Amazon.ElasticLoadBalancing.Model;
using Jallavik.Cloud.Amazon.Storage;
using Jallavik.Cloud.Common;
using Jallavik.Cloud.Properties;
using Jallavik.FileSync.Common;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;

namespace Jallavik.Cloud.Amazon.Deployment.EC2
{
    /// <summary>
    /// Holds one set of credentials and one region for its whole lifetime, and every method works
    /// against that region except GetAmazonMachineId, which builds its own client for the region it
    /// is asked about. The base class supplies RaiseFormatedMessage, which CreateKeyPair uses to
    /// report where it saved a key file.
    /// </summary>
    public class Compute : Jallavik.Cloud.Azure.HandleProgressChangeEvent
    {
        private string _accessKey = string.Empty;
        private string _secretKey = string.Empty;
        /// <summary>
        /// Stays empty when the caller passes "no preference". An empty location makes each client
        /// property fall back to the SDK's default endpoint instead of building a regional URL.
        /// </summary>
        private string _location = string.Empty;
        /// <summary>
        /// Carries the same credentials and the lower-cased region to CommonBucketManager when
        /// CombinedTemplateBody looks up the install file path.
        /// </summary>
        private AWSAPITokens _apiTokens = new AWSAPITokens();

        /// <summary>
        /// Location must not be null, because ToLower is called on it. The comparison ignores case,
        /// so "No Preference" and "NO PREFERENCE" both leave the location empty. Any other value is
        /// stored lower-cased, so "US-West-2" becomes "us-west-2".
        /// </summary>
        public Compute(string AccessKey, string SecretKey, string Location)
        {
            _accessKey = AccessKey;
            _secretKey = SecretKey;
            if (Location.ToLower() != "no preference")
            {
                _location = Location.ToLower();
            }
            _apiTokens.AccessKey = AccessKey;
            _apiTokens.SecretKey = SecretKey;
            _apiTokens.Region = _location;
        }

        /// <summary>
        /// Uses the given clients as they are, so the lazy properties never build their own. The
        /// credential fields and location keep their initial values and _apiTokens is left unset.
        /// GetAmazonMachineId's per-region client and the bucket lookup in CombinedTemplateBody
        /// still read those fields.
        /// </summary>
        internal Compute(global::Amazon.EC2.AmazonEC2 client, global::Amazon.CloudFormation.AmazonCloudFormation formation, global::Amazon.ElasticLoadBalancing.AmazonElasticLoadBalancing loadbalancer)
        {
            _ec2Client = client;
            _cfClient = formation;
            _lbClient = loadbalancer;
        }

        #region "Properties"

        private AmazonEC2 _ec2Client;
        private AmazonEC2 EC2Client
        {
            get
            {
                if (_ec2Client == null)
                {
                    if (string.IsNullOrEmpty(_location))
                    {
                        _ec2Client = AWSClientFactory.CreateAmazonEC2Client(_accessKey, _secretKey);
                    }
                    else
                    {
                        AmazonEC2Config config = new AmazonEC2Config();
                        config.ServiceURL = "https://ec2." + _location + ".amazonaws.com";
                        _ec2Client = AWSClientFactory.CreateAmazonEC2Client(_accessKey, _secretKey, config);
                    }
                }
                return _ec2Client;
            }
        }

        private AmazonCloudFormation _cfClient;
        private AmazonCloudFormation CloudFormationClient
        {
            get
            {
                if (_cfClient == null)
                {
                    if (string.IsNullOrEmpty(_location))
                    {
                        _cfClient = AWSClientFactory.CreateAmazonCloudFormationClient(_accessKey, _secretKey);
                    }
                    else
                    {
                        AmazonCloudFormationConfig config = new AmazonCloudFormationConfig();
                        config.ServiceURL = "https://cloudformation." + _location + ".amazonaws.com";
                        _cfClient = AWSClientFactory.CreateAmazonCloudFormationClient(_accessKey, _secretKey, config);
                    }
                }
                return _cfClient;
            }
        }

        private AmazonElasticLoadBalancing _lbClient;
        /// <summary>
        /// Follows the same lazy pattern as EC2Client, with the elasticloadbalancing host prefix in
        /// the regional URL.
        /// </summary>
        private AmazonElasticLoadBalancing ElasticLoadBalanceClient
        {
            get
            {
                if (_lbClient == null)
                {
                    if (string.IsNullOrEmpty(_location))
                    {
                        _lbClient = AWSClientFactory.CreateAmazonElasticLoadBalancingClient(_accessKey, _secretKey);
                    }
                    else
                    {
                        AmazonElasticLoadBalancingConfig config = new AmazonElasticLoadBalancingConfig();
                        config.ServiceURL = "https://elasticloadbalancing." + _location + ".amazonaws.com";
                        _lbClient = AWSClientFactory.CreateAmazonElasticLoadBalancingClient(_accessKey, _secretKey, config);
                    }
                }
                return _lbClient;
            }
        }

        #endregion

        #region "Helpers"

        /// <summary>
        /// Copies each SDK group, with its ingress and egress rules, their user/group pairs and its
        /// tags, into the SecurityGroup type this class returns. The final FindAll keeps only
        /// groups whose VpcId equals the empty string. A group whose VpcId is null, or holds a VPC
        /// id, is left out of the result.
        /// </summary>
        private List<SecurityGroup> ConvertToSecurityGroup(List<global::Amazon.EC2.Model.SecurityGroup> SecurityGroups)
        {
            List<SecurityGroup> listSecGroups = SecurityGroups.ConvertAll<SecurityGroup>(x => new SecurityGroup()
            {
                GroupId = x.GroupId,
                GroupDescription = x.GroupDescription,
                GroupName = x.GroupName,
                OwnerId = x.OwnerId,
                VpcId = x.VpcId,
                IpPermission = x.IpPermission.ConvertAll<IpPermission>(ip => new IpPermission()
                {
                    IpProtocol = ip.IpProtocol,
                    FromPort = ip.FromPort,
                    IpRange = ip.IpRange,
                    ToPort = ip.ToPort,
                    UserIdGroupPair = ip.UserIdGroupPair.ConvertAll<UserIdGroupPair>(ugp => new UserIdGroupPair()
                    {
                        GroupId = ugp.GroupId,
                        GroupName = ugp.GroupName,
                        UserId = ugp.UserId
                    })
                }),
                IpPermissionsEgress = x.IpPermissionsEgress.ConvertAll<IpPermission>(ipe => new IpPermission()
                {
                    IpProtocol = ipe.IpProtocol,
                    FromPort = ipe.FromPort,
                    IpRange = ipe.IpRange,
                    ToPort = ipe.ToPort,
                    UserIdGroupPair = ipe.UserIdGroupPair.ConvertAll<UserIdGroupPair>(ugp => new UserIdGroupPair()
                    {
                        GroupId = ugp.GroupId,
                        GroupName = ugp.GroupName,
                        UserId = ugp.UserId
                    })
                }),
                Tag = x.Tag.ConvertAll<Tag>(tg => new Tag()
                {
                    Key = tg.Key,
                    Value = tg.Value
                })
            }).FindAll(x => x.VpcId == string.Empty);
            return listSecGroups;
        }

        #endregion        

        /// <summary>
        /// Asks EC2 only for the named key pairs and copies the fingerprint, material and name of
        /// each. An empty response gives an empty list. Errors from the service, for example for a
        /// name that does not exist, pass to the caller unchanged.
        /// </summary>
        public List<KeyPair> GetKeyPair(List<string> KeyName)
        {
            List<KeyPair> ListKeyPair = new List<KeyPair>();
            try
            {
                DescribeKeyPairsResponse Response = this.EC2Client.DescribeKeyPairs(new DescribeKeyPairsRequest() { KeyName = KeyName });
                if (Response != null && Response.DescribeKeyPairsResult.KeyPair.Count > 0)
                {
                    ListKeyPair = Response.DescribeKeyPairsResult.KeyPair.ConvertAll<KeyPair>(x => new KeyPair()
                    { KeyFingerprint = x.KeyFingerprint, KeyMaterial = x.KeyMaterial, KeyName = x.KeyName });
                }
            }
            catch (AmazonEC2Exception)
            {
                throw;
            }
            return ListKeyPair;
        }

        /// <summary>
        /// Works like the overload above but sends no name filter, so every key pair in the
        /// client's region is returned.
        /// </summary>
        public List<KeyPair> GetKeyPair()
        {
            List<KeyPair> ListKeyPair = new List<KeyPair>();
            try
            {
                DescribeKeyPairsResponse Response = this.EC2Client.DescribeKeyPairs(new DescribeKeyPairsRequest());
                if (Response != null && Response.DescribeKeyPairsResult.KeyPair.Count > 0)
                {
                    ListKeyPair = Response.DescribeKeyPairsResult.KeyPair.ConvertAll<KeyPair>(x => new KeyPair()
                    { KeyFingerprint = x.KeyFingerprint, KeyMaterial = x.KeyMaterial, KeyName = x.KeyName });
                }
            }
            catch (AmazonEC2Exception)
            {
                throw;
            }
            return ListKeyPair;
        }

        /// <summary>
        /// EC2 matches the names, and the answer then goes through ConvertToSecurityGroup, so a VPC
        /// group is not returned even when it is named here.
        /// </summary>
        public List<SecurityGroup> GetSecurityGroups(List<string> GroupName)
        {
            List<SecurityGroup> ListGroups = new List<SecurityGroup>();
            try
            {
                DescribeSecurityGroupsResponse Response = this.EC2Client.DescribeSecurityGroups(new DescribeSecurityGroupsRequest() { GroupName = GroupName });
                if (Response != null && Response.DescribeSecurityGroupsResult.SecurityGroup.Count > 0)
                {
                    ListGroups = ConvertToSecurityGroup(Response.DescribeSecurityGroupsResult.SecurityGroup);
                }
            }
            catch (AmazonEC2Exception)
            {
                throw;
            }
            return ListGroups;
        }

        /// <summary>
        /// Lists every security group the region returns, except those that ConvertToSecurityGroup
        /// leaves out.
        /// </summary>
        public List<SecurityGroup> GetSecurityGroups()
        {
            List<SecurityGroup> ListGroups = new List<SecurityGroup>();
            try
            {
                DescribeSecurityGroupsResponse Response = this.EC2Client.DescribeSecurityGroups(new DescribeSecurityGroupsRequest());
                if (Response != null && Response.DescribeSecurityGroupsResult.SecurityGroup.Count > 0)
                {
                    ListGroups = ConvertToSecurityGroup(Response.DescribeSecurityGroupsResult.SecurityGroup);
                }
            }
            catch (AmazonEC2Exception)
            {
                throw;
            }
            return ListGroups;
        }

        /// <summary>
        /// Returns true only when the service answers with at least one stack. Errors from
        /// DescribeStacks are not caught here and reach the caller.
        /// </summary>
        public bool IsStackExisting(string StackName)
        {
            bool isStackExisting = false;
            DescribeStacksResponse Response = this.CloudFormationClient.DescribeStacks(new DescribeStacksRequest() { StackName = StackName });
            if ((Response != null) && (Response.DescribeStacksResult != null) && (Response.DescribeStacksResult.Stacks != null) && (Response.DescribeStacksResult.Stacks.Count > 0))
            {
                isStackExisting = true;
            }
            return isStackExisting;
        }

        /// <summary>
        /// Sends a reboot request for one instance and returns without waiting for the reboot to
        /// finish.
        /// </summary>
        public void ReBootInstance(string InstanceId)
        {
            try
            {
                this.EC2Client.RebootInstances(new RebootInstancesRequest()
                {
                    InstanceId = new List<string>() { InstanceId }
                });
            }
            catch (AmazonEC2Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Stops every instance tagged with the stack name, with Force set, and then blocks until
        /// each one reports Stopped. Instances are awaited in list order with a one-minute sleep
        /// before each check, so even an instance that is already stopped costs one minute. Any
        /// exception ends the method without reaching the caller.
        /// </summary>
        public void StopSite(string StackName)
        {
            try
            {
                List<string> InstanceIds = GetInstanceIdsFromStackName(StackName);
                // A failed stop request throws here and ends the method before the polling below.
                this.EC2Client.StopInstances(new StopInstancesRequest() { InstanceId = InstanceIds, Force = true });
                foreach (string InstanceId in InstanceIds)
                {
                    // The starting value only has to differ from Stopped, because the do-while
                    // checks the status only after the first sleep.
                    InstanceStatus instanceStatus = InstanceStatus.Running;
                    do
                    {
                        // 60000 ms gives one minute between polls. The loop has no overall
                        // timeout.
                        System.Threading.Thread.Sleep(60000);
                        instanceStatus = GetInstanceStatus(InstanceId);
                    } while (instanceStatus != InstanceStatus.Stopped);
                }
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Starts every instance tagged with the stack name and waits for each one to report
        /// Running. For a stack with a single instance it then reassociates an address taken from
        /// the stack's first output. Any exception ends the method without reaching the caller.
        /// </summary>
        public void StartSite(string StackName)
        {
            try
            {
                List<string> InstanceIds = GetInstanceIdsFromStackName(StackName);
                this.EC2Client.StartInstances(new StartInstancesRequest() { InstanceId = InstanceIds });
                foreach (string InstanceId in InstanceIds)
                {
                    // Waits for every instance to reach Running before the address is
                    // reassociated. The wait has no timeout; a failed start request throws above
                    // and ends the method before the wait.
                    InstanceStatus instanceStatus = InstanceStatus.Stopped;
                    do
                    {
                        System.Threading.Thread.Sleep(60000); //Waiting one minute before poll again
                        instanceStatus = GetInstanceStatus(InstanceId);
                    } while (instanceStatus != InstanceStatus.Running);
                }
                // The address step runs only when the stack has exactly one instance. With two or
                // more instances nothing is associated.
                if (InstanceIds.Count == 1)
                {
                    DescribeStacksResponse dsResponse = CloudFormationClient.DescribeStacks(
                        new DescribeStacksRequest()
                        {
                            StackName = StackName
                        });
                    if (dsResponse != null && dsResponse.DescribeStacksResult.Stacks.Count > 0 && dsResponse.DescribeStacksResult.Stacks[0].Outputs.Count > 0)
                    {
                        string publicDns = dsResponse.DescribeStacksResult.Stacks[0].Outputs[0].OutputValue;
                        publicDns = publicDns.Substring(7, publicDns.Length - 7); //Remove the HTTP:// from the front
                        this.EC2Client.AssociateAddress(
                           new AssociateAddressRequest()
                           {
                               InstanceId = InstanceIds[0],
                               PublicIp = publicDns
                           }
                        );
                    }
                }
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Finds the load balancer by name and looks up only the first instance registered with it.
        /// DescribeInstances is given that single id, so the list holds at most that one instance
        /// id. EC2 errors give an empty list, while load balancer errors are not caught and reach
        /// the caller.
        /// </summary>
        internal List<string> GetInstancesFromLoadBalancer(string LoadBalancerName)
        {
            List<string> listInstanceIds = new List<string>();
            try
            {
                global::Amazon.ElasticLoadBalancing.Model.DescribeLoadBalancersResponse loadBalancerResponse =
                  ElasticLoadBalanceClient.DescribeLoadBalancers(new global::Amazon.ElasticLoadBalancing.Model.DescribeLoadBalancersRequest()
                  {
                      LoadBalancerNames = new List<string>() { LoadBalancerName }
                  });
                if (loadBalancerResponse.DescribeLoadBalancersResult.LoadBalancerDescriptions.Count > 0
                    && loadBalancerResponse.DescribeLoadBalancersResult.LoadBalancerDescriptions[0].Instances.Count > 0)
                {
                    global::Amazon.EC2.Model.DescribeInstancesResponse response = this.EC2Client.DescribeInstances(
                      new global::Amazon.EC2.Model.DescribeInstancesRequest()
                      {
                          // Instances[0] is the first entry in the balancer's list of registered
                          // instances. Any other registered instances are not looked up.
                          InstanceId = new List<string>() { loadBalancerResponse.DescribeLoadBalancersResult.LoadBalancerDescriptions[0].Instances[0].InstanceId }
                      });
                    if (response != null && response.DescribeInstancesResult.Reservation.Count > 0 && response.DescribeInstancesResult.Reservation[0].RunningInstance.Count > 0)
                    {
                        for (int intCount = 0; intCount < response.DescribeInstancesResult.Reservation[0].RunningInstance.Count; intCount++)
                        {
                            listInstanceIds.Add(response.DescribeInstancesResult.Reservation[0].RunningInstance[intCount].InstanceId);
                        }
                    }
                }
            }
            catch (global::Amazon.EC2.AmazonEC2Exception)
            {
                //Swallow Exception
            }
            return listInstanceIds;
        }

        /// <summary>
        /// Filters instances by their public IP address through the "ip-address" filter and reports
        /// the id and state of the first match. With no match, or on an EC2 error, the
        /// InstanceInformation is returned as it was constructed.
        /// </summary>
        internal InstanceInformation GetInstanceInfoFromIpAddress(string IpAddress)
        {
            InstanceInformation instanceInformation = new InstanceInformation();
            try
            {
                List<global::Amazon.EC2.Model.Filter> FilterList = new List<global::Amazon.EC2.Model.Filter>();
                global::Amazon.EC2.Model.Filter filter = new global::Amazon.EC2.Model.Filter();
                filter.Name = "ip-address";
                filter.Value = new List<string>() { IpAddress };
                FilterList.Add(filter);

                global::Amazon.EC2.Model.DescribeInstancesResponse response = this.EC2Client.DescribeInstances(
                   new global::Amazon.EC2.Model.DescribeInstancesRequest()
                   {
                       Filter = FilterList
                   });

                if (response != null && response.DescribeInstancesResult.Reservation.Count > 0 && response.DescribeInstancesResult.Reservation[0].RunningInstance.Count > 0)
                {
                    instanceInformation.InstanceId = response.DescribeInstancesResult.Reservation[0].RunningInstance[0].InstanceId;
                    // The numeric EC2 state code is cast straight to InstanceStatus. The result is
                    // meaningful only where the enum uses the same numbers as EC2, for example 16
                    // for running and 80 for stopped.
                    instanceInformation.Status = (InstanceStatus)((int)response.DescribeInstancesResult.Reservation[0].RunningInstance[0].InstanceState.Code);
                }

            }
            catch (global::Amazon.EC2.AmazonEC2Exception)
            {
                //Swallow Exception
            }
            return instanceInformation;
        }

        /// <summary>
        /// CloudFormation tags each instance it creates with aws:cloudformation:stack-name, which
        /// is what this filter matches. No state filter is applied, so instances in any state are
        /// included. Ids are gathered from every reservation in response order, and EC2 errors
        /// reach the caller.
        /// </summary>
        internal List<string> GetInstanceIdsFromStackName(string StackName)
        {
            List<string> listInstanceIds = new List<string>();
            try
            {
                //Get the InstanceId and check the State
                List<global::Amazon.EC2.Model.Filter> FilterList = new List<global::Amazon.EC2.Model.Filter>();
                global::Amazon.EC2.Model.Filter filter = new global::Amazon.EC2.Model.Filter();
                filter.Name = "tag:aws:cloudformation:stack-name";
                filter.Value = new List<string>() { StackName };
                FilterList.Add(filter);

                global::Amazon.EC2.Model.DescribeInstancesResponse response = this.EC2Client.DescribeInstances(
                   new global::Amazon.EC2.Model.DescribeInstancesRequest()
                   {
                       Filter = FilterList
                   });

                // The guard checks only the first reservation. If that one holds no instances, the
                // later reservations are not read either.
                if (response != null && response.DescribeInstancesResult.Reservation.Count > 0 && response.DescribeInstancesResult.Reservation[0].RunningInstance.Count > 0)
                {
                    foreach (global::Amazon.EC2.Model.Reservation reservation in response.DescribeInstancesResult.Reservation)
                    {
                        foreach (global::Amazon.EC2.Model.RunningInstance runninginstance in reservation.RunningInstance)
                        {
                            listInstanceIds.Add(runninginstance.InstanceId);
                        }
                    }
                }
            }
            catch (global::Amazon.EC2.AmazonEC2Exception)
            {
                throw;
            }
            return listInstanceIds;
        }

        /// <summary>
        /// Returns the initial Running when the response holds no instance. StartSite's wait
        /// therefore treats a missing instance as started, while StopSite's wait keeps polling. EC2
        /// errors reach the caller.
        /// </summary>
        public InstanceStatus GetInstanceStatus(string InstanceId)
        {
            InstanceStatus instanceStatus = InstanceStatus.Running;
            try
            {
                //Get the InstanceId and check the State
                global::Amazon.EC2.Model.DescribeInstancesResponse instanceResponse = this.EC2Client.DescribeInstances(
                   new global::Amazon.EC2.Model.DescribeInstancesRequest()
                   {
                       InstanceId = new List<string>() { InstanceId }
                   });

                if (instanceResponse != null && instanceResponse.DescribeInstancesResult.Reservation.Count > 0 && instanceResponse.DescribeInstancesResult.Reservation[0].RunningInstance.Count > 0)
                {
                    // Uses the same direct cast of the EC2 state code as
                    // GetInstanceInfoFromIpAddress, so the same numbering rule applies.
                    instanceStatus = (InstanceStatus)((int)instanceResponse.DescribeInstancesResult.Reservation[0].RunningInstance[0].InstanceState.Code);
                }
            }
            catch (global::Amazon.EC2.AmazonEC2Exception)
            {
                throw;
            }
            return instanceStatus;
        }

        /// <summary>
        /// Returns the raw SDK response for every address in the client's region, with no
        /// conversion. Errors reach the caller.
        /// </summary>
        public DescribeAddressesResponse GetAddresses()
        {
            return this.EC2Client.DescribeAddresses(new DescribeAddressesRequest());
        }

        /// <summary>
        /// Lists every instance in the region and takes the first reservation, in response order,
        /// whose first instance has a client token beginning with StackName. It returns that
        /// instance's id and public DNS name. With no match, the InstanceInformation stays as it
        /// was constructed.
        /// </summary>
        public InstanceInformation GetMachineId(string StackName)
        {
            InstanceInformation instanceInformation = new InstanceInformation();
            global::Amazon.EC2.Model.DescribeInstancesResponse response = this.EC2Client.DescribeInstances(new global::Amazon.EC2.Model.DescribeInstancesRequest());
            if (response != null && response.DescribeInstancesResult.Reservation.Count > 0)
            {
                // Only RunningInstance[0] of each reservation is tested. StartsWith is a prefix
                // test, so a token "shop-abc" matches the stack name "shop".
                global::Amazon.EC2.Model.Reservation reservation = response.DescribeInstancesResult.Reservation.Find(x => x.RunningInstance[0].ClientToken.StartsWith(StackName));
                if (reservation != null)
                {
                    instanceInformation.InstanceId = reservation.RunningInstance[0].InstanceId;
                    instanceInformation.PublicDns = reservation.RunningInstance[0].PublicDnsName;                    
                }
            }
            return instanceInformation;
        }

        /// <summary>
        /// Creates the key pair named in the arguments and writes the key material EC2 returns to a
        /// .pem file in a CloudPemKey folder beside the entry assembly. With no KeyPair in the
        /// arguments nothing is created, and the method still returns true. EC2 errors reach the
        /// caller.
        /// </summary>
        internal bool CreateKeyPair(ServiceArguments Arguments)
        {
            try
            {
                if (Arguments.ComputeArguments.KeyPair != null)
                {
                    // EC2 rejects a name that already exists. That error reaches the caller before
                    // any folder or file is touched.
                    CreateKeyPairResponse Response = this.EC2Client.CreateKeyPair(new CreateKeyPairRequest() { KeyName = Arguments.ComputeArguments.KeyPair.KeyName });
                    if ((Response != null) && (Response.CreateKeyPairResult.KeyPair != null))
                    {
                        //Create directory on file system
                        string directory = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location) + Path.DirectorySeparatorChar + "CloudPemKey";
                        if (!System.IO.Directory.Exists(directory))
                        {
                            System.IO.Directory.CreateDirectory(directory);
                        }
                        // For the key name "site1" this gives the CloudPemKey folder followed by
                        // site1.pem.
                        string filename = directory + "\\" + Arguments.ComputeArguments.KeyPair.KeyName + ".pem";
                        // OpenOrCreate together with the seek to the end keeps an existing file of
                        // the same name and appends the new material after its content.
                        using (FileStream fstream = new FileStream(filename, FileMode.OpenOrCreate, FileAccess.Write))
                        {
                            using (StreamWriter writer = new StreamWriter(fstream))
                            {
                                writer.BaseStream.Seek(0, SeekOrigin.End); // move the cursor to the end of the file
                                writer.WriteLine(Response.CreateKeyPairResult.KeyPair.KeyMaterial);
                            }
                        }
                        // Reports the save through the base class's message event, with the file
                        // path as the only format argument.
                        RaiseFormatedMessage("Keypair file saved to location {0}", filename);
                    }
                }
            }
            catch (AmazonEC2Exception)
            {
                throw;
            }
            return true;
        }

        /// <summary>
        /// Deletes the key pair in EC2 only. A .pem file written earlier by CreateKeyPair stays on
        /// disk.
        /// </summary>
        internal void DeleteKeyPair(string KeyPairName)
        {
            try
            {
                this.EC2Client.DeleteKeyPair(new DeleteKeyPairRequest() { KeyName = KeyPairName });
            }
            catch (AmazonEC2Exception)
            {
                throw;
            }
        }

        internal bool CreateSecurityGroup(ServiceArguments args)
        {
            return true;
        }

        /// <summary>
        /// Sends a create request for a stack named after ComputeArguments.Name, using the template
        /// from StackTemplateBody. ComputeArguments.KeyPair must be set, and SecurityGroup must be
        /// set too when CreateSecurityGroup is false. The call returns once CloudFormation accepts
        /// the request; creation then continues in the service and can be followed with
        /// GetStackStatus and GetStackEvents. DisableRollback keeps the resources of a failed
        /// creation, and CAPABILITY_IAM lets the template declare IAM resources.
        /// </summary>
        internal bool CreateStack(CloudServiceRequest cloudServiceRequest)
        {
            ServiceArguments Arguments = cloudServiceRequest.ServiceArguments;
            bool IsStackCreated = false;
            try
            {
                List<global::Amazon.CloudFormation.Model.Parameter> ParameterList = new List<global::Amazon.CloudFormation.Model.Parameter>();
                global::Amazon.CloudFormation.Model.Parameter keyPairParameter = new global::Amazon.CloudFormation.Model.Parameter()
                {
                    ParameterKey = "KeyPairName",
                    ParameterValue = Arguments.ComputeArguments.KeyPair.KeyName
                };
                ParameterList.Add(keyPairParameter);
                // The JallavikSecurityGroup parameter is passed only when an existing group is
                // reused. The template from CombinedTemplateBody declares it only in that case,
                // and the two choices must agree.
                if (!Arguments.ComputeArguments.CreateSecurityGroup)
                {
                    global::Amazon.CloudFormation.Model.Parameter SecurityGroupParameter = new global::Amazon.CloudFormation.Model.Parameter()
                    {
                        ParameterKey = "JallavikSecurityGroup",
                        ParameterValue = Arguments.ComputeArguments.SecurityGroup.GroupName
                    };
                    ParameterList.Add(SecurityGroupParameter);
                }

                CreateStackRequest request = new CreateStackRequest()
                {
                    StackName = Arguments.ComputeArguments.Name,
                    TemplateBody = StackTemplateBody(Arguments, cloudServiceRequest.CMSVersion),
                    DisableRollback = true,
                    Capabilities = new List<string>() { "CAPABILITY_IAM" },
                    Parameters = ParameterList
                };
                // Nothing but CloudFormation errors is caught, so exceptions raised while building
                // the template also reach the caller.
                this.CloudFormationClient.CreateStack(request);
                IsStackCreated = true;
            }
            catch (global::Amazon.CloudFormation.AmazonCloudFormationException)
            {
                throw;
            }
            return IsStackCreated;
        }

        /// <summary>
        /// Sends the same parameters and template as CreateStack, so ComputeArguments.Name must
        /// name a stack that already exists. No DisableRollback is set on the update.
        /// CloudFormation errors, such as the one for an update that changes nothing, reach the
        /// caller.
        /// </summary>
        internal bool UpdateStack(CloudServiceRequest cloudServiceRequest)
        {
            ServiceArguments Arguments = cloudServiceRequest.ServiceArguments;
            bool IsStackUpdated = false;
            try
            {
                List<global::Amazon.CloudFormation.Model.Parameter> ParameterList = new List<global::Amazon.CloudFormation.Model.Parameter>();
                global::Amazon.CloudFormation.Model.Parameter keyPairParameter = new global::Amazon.CloudFormation.Model.Parameter()
                {
                    ParameterKey = "KeyPairName",
                    ParameterValue = Arguments.ComputeArguments.KeyPair.KeyName
                };
                ParameterList.Add(keyPairParameter);
                // Must follow the same rule as in CreateStack, because the template comes from the
                // same CombinedTemplateBody call.
                if (!Arguments.ComputeArguments.CreateSecurityGroup)
                {
                    global::Amazon.CloudFormation.Model.Parameter SecurityGroupParameter = new global::Amazon.CloudFormation.Model.Parameter()
                    {
                        ParameterKey = "JallavikSecurityGroup",
                        ParameterValue = Arguments.ComputeArguments.SecurityGroup.GroupName
                    };
                    ParameterList.Add(SecurityGroupParameter);
                }
                UpdateStackRequest request = new UpdateStackRequest()
                {
                    StackName = Arguments.ComputeArguments.Name,
                    TemplateBody = StackTemplateBody(Arguments, cloudServiceRequest.CMSVersion),
                    Capabilities = new List<string>() { "CAPABILITY_IAM" },
                    Parameters = ParameterList
                };
                this.CloudFormationClient.UpdateStack(request);
                IsStackUpdated = true;
            }
            catch (global::Amazon.CloudFormation.AmazonCloudFormationException)
            {
                throw;
            }
            return IsStackUpdated;
        }

        /// <summary>
        /// Only sends the delete request, and CloudFormation removes the resources afterwards.
        /// Until then, GetStackStatus can report DELETE_IN_PROGRESS. Errors reach the caller.
        /// </summary>
        internal bool DeleteStack(string StackName)
        {
            bool IsStackDeleted = false;
            try
            {
                DeleteStackRequest request = new DeleteStackRequest()
                {
                    StackName = StackName
                };
                this.CloudFormationClient.DeleteStack(request);
            }
            catch (global::Amazon.CloudFormation.AmazonCloudFormationException)
            {
                throw;
            }
            return IsStackDeleted;
        }

        /// <summary>
        /// The template of the stack, as CreateStack and UpdateStack send it. Any nonzero
        /// maximum, including a negative one, selects the auto-scaling template. CombinedTemplateBody
        /// then falls back to InstanceCount for a maximum of zero or less.
        /// </summary>
        private string StackTemplateBody(ServiceArguments Arguments, string CMS_BuildNumber)
        {
            // InstanceCount 2 with a maximum of 6 gives the auto-scaling template. InstanceCount 1
            // with a maximum of 0 gives the single template, and InstanceCount 3 with a maximum of
            // 0 gives the load-balanced one.
            if (Arguments.ComputeArguments.AutoScalingInstanceMaxCount != 0)
            {
                return LoadBalancedWithAutoScalingTemplateBody(Arguments, CMS_BuildNumber);
            }

            return Arguments.ComputeArguments.InstanceCount == 1 ?
                SingleInstanceTemplateBody(Arguments, CMS_BuildNumber) :
                LoadBalancedTemplateBody(Arguments, CMS_BuildNumber);
        }

        /// <summary>
        /// This method and LoadBalancedTemplateBody both pass AutoScale false. CombinedTemplateBody
        /// tells the two apart by InstanceCount.
        /// </summary>
        private string SingleInstanceTemplateBody(ServiceArguments Arguments, string CMS_BuildNumber)
        {
            return CombinedTemplateBody(Arguments, CMS_BuildNumber, false);
        }

        private string LoadBalancedWithAutoScalingTemplateBody(ServiceArguments Arguments, string CMS_BuildNumber)
        {
            return CombinedTemplateBody(Arguments, CMS_BuildNumber, true);
        }

        private string LoadBalancedTemplateBody(ServiceArguments Arguments, string CMS_BuildNumber)
        {
            return CombinedTemplateBody(Arguments, CMS_BuildNumber, false);
        }


        /// <summary>
        /// Fills the tokens of the base template resource with fragments and values, one Replace at
        /// a time on the whole accumulated string. A fragment inserted early can carry tokens that
        /// a later step fills, so moving a step can change the result. If the base resource is null
        /// or empty, it is returned unchanged.
        /// </summary>
        internal string CombinedTemplateBody(ServiceArguments Arguments, string CMS_BuildNumber, bool AutoScale)
        {
            string cloudFormationTemplate = Resources.AmzDeployTokenizedJSON;

            if (!string.IsNullOrEmpty(cloudFormationTemplate))
            {
                // None, Single, multiple templates initialization
                bool isSingle = (Arguments.ComputeArguments.InstanceCount == 1 && AutoScale == false) ? true : false;    // if false it is multiple, if true it is single
                string objectLevelDescription = string.Empty;

                // Add description section
                if (isSingle)
                {
                    objectLevelDescription = "Jallavik Single Web Server Installation";
                }
                else
                {
                    objectLevelDescription = "Jallavik Multiple Web Server Installation Template";
                }

                // Replace substitutes every occurrence of the token, not just the first one.
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%ObjectLevelDescriptionToken%>", objectLevelDescription);

                // Add the security group segment but ensure to include the unique security group name if one was provided
                string securityGroupItselfCreate = string.Empty;
                string securityGroup = string.Empty;
                // Exactly one of the two security-group fragments is inserted, and the other token
                // is replaced by an empty string. This choice has to agree with CreateStack and
                // UpdateStack, which pass the group-name parameter only when no group is created.
                if (Arguments.ComputeArguments.CreateSecurityGroup)
                {
                    securityGroupItselfCreate = Resources.AmzDeployTellaraSecGrpCreateJSON;
                }
                else
                {
                    securityGroup = Resources.AmzDeployTellaraSecGrpJSON;
                }
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%JallavikSecurityGroupToken%>", securityGroup);
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%TellaraSecGrpCreateToken%>", securityGroupItselfCreate);

                // Select and add instance type
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%DefaultEC2InstanceTypeToken%>", Arguments.ComputeArguments.IntanceType.ToString());

                // Just simple (no autoscale) multiple instance parameters
                string multiweb_inst_parameters = string.Empty;
                // The health-check values come from appSettings. A missing or blank key falls back
                // to 3, 5, 30 and 5 respectively. Values are inserted as text without parsing, so
                // a setting of "ten" goes into the template as it stands.
                multiweb_inst_parameters = Resources.AmzDeployMutlipleInstanceParamsJSON;
                string multiweb_inst_healthythreshold = string.IsNullOrWhiteSpace(ConfigurationManager.AppSettings["HealthyThreshold"]) ? "3" : ConfigurationManager.AppSettings["HealthyThreshold"];
                string multiweb_inst_unhealthythreshold = string.IsNullOrWhiteSpace(ConfigurationManager.AppSettings["UnhealthyThreshold"]) ? "5" : ConfigurationManager.AppSettings["UnhealthyThreshold"];
                string multiweb_inst_healthcheckinterval = string.IsNullOrWhiteSpace(ConfigurationManager.AppSettings["HealthCheckInterval"]) ? "30" : ConfigurationManager.AppSettings["HealthCheckInterval"];
                string multiweb_healthchecktimeout = string.IsNullOrWhiteSpace(ConfigurationManager.AppSettings["HealthCheckTimeout"]) ? "5" : ConfigurationManager.AppSettings["HealthCheckTimeout"];
                multiweb_inst_parameters = multiweb_inst_parameters.Replace("<%MultipleInstanceHealthyThresholdToken%>", multiweb_inst_healthythreshold);
                multiweb_inst_parameters = multiweb_inst_parameters.Replace("<%MultipleInstanceUnhealthyThresholdToken%>", multiweb_inst_unhealthythreshold);
                multiweb_inst_parameters = multiweb_inst_parameters.Replace("<%MultipleInstanceIntervalToken%>", multiweb_inst_healthcheckinterval);
                multiweb_inst_parameters = multiweb_inst_parameters.Replace("<%MultipleInstanceHealthCheckTimeoutToken%>", multiweb_healthchecktimeout);

                cloudFormationTemplate = cloudFormationTemplate.Replace("<%MultipleInstanceParametersToken%>", multiweb_inst_parameters);

                // When working with autoscaling a different set of parameters must be injected.
                string autoscale_inst_parameters = string.Empty;

                if (AutoScale == true)
                {
                    // Only auto-scale mode fills these parameters. In other modes the token below
                    // is replaced by an empty string.
                    autoscale_inst_parameters = Resources.AmzDeployAutoScaleParamsJSON;

                    string autoscale_min_size = Arguments.ComputeArguments.InstanceCount.ToString();
                    // The minimum is always InstanceCount, and a maximum of zero or less falls
                    // back to InstanceCount. InstanceCount 2 with a maximum of 6 gives 2 and 6;
                    // with a maximum of -1 it gives 2 and 2.
                    string autoscale_max_size = Arguments.ComputeArguments.AutoScalingInstanceMaxCount <= 0 ? Arguments.ComputeArguments.InstanceCount.ToString() : Arguments.ComputeArguments.AutoScalingInstanceMaxCount.ToString();
                    // Each value below falls back to the literal default when its appSettings key
                    // is missing or blank. For example, no CoolDown key gives "300", and no
                    // LowerBreachScaleIncrement key gives "-1".
                    string autoscale_cooldown = !string.IsNullOrWhiteSpace(ConfigurationManager.AppSettings["CoolDown"]) ? ConfigurationManager.AppSettings["CoolDown"] : "300";
                    string autoscale_metric = !string.IsNullOrWhiteSpace(ConfigurationManager.AppSettings["CloudWatchMetricName"]) ? ConfigurationManager.AppSettings["CloudWatchMetricName"] : "NetworkOut";
                    string autoscale_statistic = !string.IsNullOrWhiteSpace(ConfigurationManager.AppSettings["CloudWatchStatistic"]) ? ConfigurationManager.AppSettings["CloudWatchStatistic"] : "Average";
                    string autoscale_period = !string.IsNullOrWhiteSpace(ConfigurationManager.AppSettings["Period"]) ? ConfigurationManager.AppSettings["Period"] : "300";
                    string autoscale_ubreachscaleincrement = !string.IsNullOrWhiteSpace(ConfigurationManager.AppSettings["UpperBreachScaleIncrement"]) ? ConfigurationManager.AppSettings["UpperBreachScaleIncrement"] : "1";
                    string autoscale_lbreachscaleincrement = !string.IsNullOrWhiteSpace(ConfigurationManager.AppSettings["LowerBreachScaleIncrement"]) ? ConfigurationManager.AppSettings["LowerBreachScaleIncrement"] : "-1";
                    string autoscale_breachduration = !string.IsNullOrWhiteSpace(ConfigurationManager.AppSettings["BreachDuration"]) ? ConfigurationManager.AppSettings["BreachDuration"] : "300";
                    string autoscale_upperthreshold = !string.IsNullOrWhiteSpace(ConfigurationManager.AppSettings["UpperThreshold"]) ? ConfigurationManager.AppSettings["UpperThreshold"] : "6000000";
                    string autoscale_lowerthreshold = !string.IsNullOrWhiteSpace(ConfigurationManager.AppSettings["LowerThreshold"]) ? ConfigurationManager.AppSettings["LowerThreshold"] : "2000000";

                    autoscale_inst_parameters = autoscale_inst_parameters.Replace("<%AutoScaleMinSizeToken%>", autoscale_min_size);
                    autoscale_inst_parameters = autoscale_inst_parameters.Replace("<%AutoScaleMaxSizeToken%>", autoscale_max_size);
                    autoscale_inst_parameters = autoscale_inst_parameters.Replace("<%AutoScaleCooldownToken%>", autoscale_cooldown);
                    autoscale_inst_parameters = autoscale_inst_parameters.Replace("<%AutoScaleMetricNameToken%>", autoscale_metric);
                    autoscale_inst_parameters = autoscale_inst_parameters.Replace("<%AutoScaleStatisticToken%>", autoscale_statistic); 
                    autoscale_inst_parameters = autoscale_inst_parameters.Replace("<%AutoScalePeriodToken%>", autoscale_period);
                    autoscale_inst_parameters = autoscale_inst_parameters.Replace("<%AutoScaleUpperBreachScaleIncrementToken%>", autoscale_ubreachscaleincrement);
                    autoscale_inst_parameters = autoscale_inst_parameters.Replace("<%AutoScaleLowerBreachScaleIncrementToken%>", autoscale_lbreachscaleincrement);                    
                    autoscale_inst_parameters = autoscale_inst_parameters.Replace("<%AutoScaleBreachDurationToken%>", autoscale_breachduration);
                    autoscale_inst_parameters = autoscale_inst_parameters.Replace("<%AutoScaleUpperThresholdToken%>", autoscale_upperthreshold);
                    autoscale_inst_parameters = autoscale_inst_parameters.Replace("<%AutoScaleLowerThresholdToken%>", autoscale_lowerthreshold);
                }
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%AutoScaleInstanceParametersToken%>", autoscale_inst_parameters);


                // add in the machine Id's for all the different regions in case no region is specified for deployment.
                // see if we can set a default from the config file.
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%us-east-1MachineIdToken%>", GetAmazonMachineId("us-east-1"));
                // Each of the eight regional tokens calls GetAmazonMachineId. For any region
                // without an appSettings entry that call queries EC2 in that region, so one
                // template can cost up to eight DescribeImages calls.
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%sa-east-1MachineIdToken%>", GetAmazonMachineId("sa-east-1"));
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%us-west-2MachineIdToken%>", GetAmazonMachineId("us-west-2"));
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%us-west-1MachineIdToken%>", GetAmazonMachineId("us-west-1"));
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%eu-west-1MachineIdToken%>", GetAmazonMachineId("eu-west-1"));
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%ap-southeast-1MachineIdToken%>", GetAmazonMachineId("ap-southeast-1"));
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%ap-southeast-2MachineIdToken%>", GetAmazonMachineId("ap-southeast-2"));
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%ap-northeast-1MachineIdToken%>", GetAmazonMachineId("ap-northeast-1"));

                string autoscale_resources = string.Empty;
                // add in the auto scale specific resources
                if (AutoScale == true)
                {
                    // The auto-scale resources fragment goes in only in auto-scale mode; otherwise
                    // its token becomes empty.
                    autoscale_resources = Resources.AmzDeployAutoScaleResourcesJSON;
                }
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%AutoScaleResourceToken%>", autoscale_resources);

                // add in the ELB
                string loadbalancerTemplate = string.Empty;
                // The load balancer fragment is inserted in every mode. Only its instance list
                // depends on the mode.
                loadbalancerTemplate = Resources.AmzDeployLoadBalancerJSON;
                // add the multiple instance parameters
                string ELB_InstDefs = string.Empty;
                if (AutoScale == false)
                {
                    // Lists Jallavik1 to JallavikN as the load balancer's instances. With
                    // InstanceCount 3 this gives [{Ref Jallavik1},{Ref Jallavik2},{Ref
                    // Jallavik3}], followed by a trailing comma for the next property.
                    ELB_InstDefs = "\n" + "\"Instances\": [ ";
                    for (int iInstance = 1; iInstance <= Arguments.ComputeArguments.InstanceCount; iInstance++)
                    {
                        ELB_InstDefs += "{ \"Ref\" : \"Jallavik" + iInstance.ToString() + "\" },";
                    }
                    // Removing the last character drops the final comma. With InstanceCount 0 the
                    // loop adds nothing, so the removed character is the space after "[" and the
                    // list ends as "[],".
                    ELB_InstDefs = ELB_InstDefs.Remove(ELB_InstDefs.Length - 1, 1); // remove the last ","
                    ELB_InstDefs += "]" + ",";
                }
                // In auto-scale mode the token is replaced by an empty string, so the fragment
                // lists no instances.
                loadbalancerTemplate = loadbalancerTemplate.Replace("<%TellaraLoadBalanceInstancesToken%>", ELB_InstDefs);

                cloudFormationTemplate = cloudFormationTemplate.Replace("<%TellaraLoadBalancerToken%>", loadbalancerTemplate);

                //Check to see if CDN is enabled to create a CloudFront Distrubution
                string cdnPublicDnsName = string.Empty;
                string cloudFrontOutput = string.Empty;
                string cdnOutput = string.Empty;
                // The CloudFront fragment and its output fragment are added only when both CDN
                // flags are set. Otherwise their tokens become empty.
                if (Arguments.CDNArguments.EnableCDN && Arguments.CDNArguments.CreateCloudFrontDistribution)
                {
                    cdnPublicDnsName = Arguments.StorageArguments.BucketName + ".s3.amazonaws.com";
                    cloudFrontOutput = Resources.AmzDeployTellaraCloudFrontJSON;
                    cdnOutput = Resources.AmzDeployTellaraCDNOutputJSON;                 
                }
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%TellaraCloudFrontToken%>", cloudFrontOutput);
                // This token is filled with the bucket host whatever the CDN flags are, so the
                // bucket "media" gives "media.s3.amazonaws.com".
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%TellaraCDNToken%>", Arguments.StorageArguments.BucketName + ".s3.amazonaws.com");
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%CDNOutputToken%>", cdnOutput);

                string ec2Instances = string.Empty;
                // set the iterations and instance type
                string instanceType = "AWS::EC2::Instance";
                // iCount sets both how many instance fragments and how many wait-condition
                // fragments are emitted.
                int iCount = Arguments.ComputeArguments.InstanceCount;
                if (AutoScale == true)
                {
                    iCount = 1;    // An instance is selected from the application parameters
                    // In auto-scale mode the single fragment is typed as a launch configuration
                    // instead of an EC2 instance.
                    instanceType = "AWS::AutoScaling::LaunchConfiguration";
                }

                // Each copy gets its own number, so InstanceCount 3 yields fragments numbered 1, 2
                // and 3. These are the numbers the load balancer's Ref list above is built from.
                for (int iInstance = 1; iInstance <= iCount; iInstance++)
                {
                    string instance = Resources.AmzDeployTellaraInstanceJSON;
                    instance = instance.Replace("<%InstanceNumToken%>", iInstance.ToString());
                    ec2Instances += instance;
                }
                // The type token is filled on the joined fragments before they enter the template,
                // so every copy gets the same type.
                ec2Instances = ec2Instances.Replace("<%InstanceTypeToken%>", instanceType);
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%TellaraInstanceToken%>", ec2Instances);

                // The build number goes into the folder path as given, and the two installer file
                // names are appended to it below.
                string baseFileLocation = string.Format("https://s3.amazonaws.com/EKTRONAWSINSTALLER/release/{0}/", CMS_BuildNumber);

                // Looks up the bucket path of install.xml with the stack name passed for two
                // arguments. The lookup uses the credentials and region stored in _apiTokens.
                CommonBucketManager bucketManager = new CommonBucketManager(_apiTokens);
                string s3Location = bucketManager.GetCommonBucketPath(true, Arguments.ComputeArguments.Name, Arguments.ComputeArguments.Name, String.Empty, "install.xml");

                cloudFormationTemplate = cloudFormationTemplate.Replace("<%CMS400BaseFileLocationToken%>", baseFileLocation + "cms400basev91.exe");
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%CMS400CloudSetupFileLocationToken%>", baseFileLocation + "ektroncloudsetup.exe");
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%AmazonBucketInstallLocationToken%>", "https://s3.amazonaws.com/" + s3Location);

                string url = string.Empty;
                // The site URL token becomes a Fn::GetAtt on the DNSName of the
                // ElasticLoadBalancer resource. The finished template must therefore declare a
                // resource with that logical name.
                url = "\"Fn::GetAtt\" : [ \"ElasticLoadBalancer\", \"DNSName\" ]";
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%TellaraUrlHrefToken%>", url);

                string waitconditions = string.Empty;
                // Wait-condition fragments are joined by commas. iCount must be at least one: with
                // none the string is empty, and Remove throws ArgumentOutOfRangeException.
                for (int iWaitCondition = 1; iWaitCondition <= iCount; iWaitCondition++)
                {
                    string waitcondition = Resources.AmzDeployTellaraWaitConditionJSON;
                    waitcondition = waitcondition.Replace("<%InstanceNumberToken%>", iWaitCondition.ToString());
                    waitconditions += waitcondition + ",";
                }
                waitconditions = waitconditions.Remove(waitconditions.Length - 1, 1);
                cloudFormationTemplate = cloudFormationTemplate.Replace("<%JallavikWaitConditionToken%>", waitconditions);
            }

            return cloudFormationTemplate;
        }

        /// <summary>
        /// Maps the status string of the first returned stack to StackStatus. A string not listed,
        /// such as ROLLBACK_COMPLETE, leaves the initial CREATE_IN_PROGRESS, and so does a response
        /// with no stacks. PublicDns is set from the first output only for CREATE_COMPLETE with at
        /// least one output; otherwise it stays empty.
        /// </summary>
        internal StackStatus GetStackStatus(string StackName, out string PublicDns)
        {
            StackStatus stackStatus = StackStatus.CREATE_IN_PROGRESS;
            PublicDns = string.Empty;
            try
            {
                DescribeStacksResponse stackResponse = this.CloudFormationClient.DescribeStacks(new DescribeStacksRequest() { StackName = StackName });
                if (stackResponse != null && stackResponse.DescribeStacksResult.Stacks.Count > 0)
                {
                    // The cases compare exact, case-sensitive strings.
                    switch (stackResponse.DescribeStacksResult.Stacks[0].StackStatus)
                    {
                        case "CREATE_IN_PROGRESS":
                            stackStatus = StackStatus.CREATE_IN_PROGRESS;
                            break;
                        case "CREATE_FAILED":
                            stackStatus = StackStatus.CREATE_FAILED;
                            break;
                        case "CREATE_COMPLETE":
                            stackStatus = StackStatus.CREATE_COMPLETE;
                            if (stackResponse.DescribeStacksResult.Stacks[0].Outputs.Count > 0)
                            {
                                PublicDns = stackResponse.DescribeStacksResult.Stacks[0].Outputs[0].OutputValue;
                            }
                            break;
                        case "UPDATE_COMPLETE":
                            stackStatus = StackStatus.UPDATE_COMPLETE;
                            break;
                        case "UPDATE_IN_PROGRESS":
                            stackStatus = StackStatus.UPDATE_IN_PROGRESS;
                            break;
                        case "UPDATE_FAILED":
                            stackStatus = StackStatus.UPDATE_FAILED;
                            break;
                        case "DELETE_IN_PROGRESS":
                            stackStatus = StackStatus.DELETE_IN_PROGRESS;
                            break;
                        case "DELETE_FAILED":
                            stackStatus = StackStatus.DELETE_FAILED;
                            break;
                        case "DELETE_COMPLETED":
                            stackStatus = StackStatus.DELETE_COMPLETED;
                            break;
                    }
                }
            }
            catch (AmazonCloudFormationException)
            {
                throw;
            }
            return stackStatus;
        }

        /// <summary>
        /// CloudFormation lists events newest first. The loop copies events until it reaches the
        /// stack's own event, with type AWS::CloudFormation::Stack and logical id equal to
        /// StackName, whose status equals the name of Status; it keeps that event and stops.
        /// Reverse then puts the kept events oldest first. For CREATE_IN_PROGRESS the result runs
        /// from the latest such stack event to the newest event. If no such event appears, every
        /// returned event is kept.
        /// </summary>
        internal List<StackEvents> GetStackEvents(string StackName, StackStatus Status)
        {
            List<StackEvents> stackEvents = new List<StackEvents>();
            DescribeStackEventsResponse response = this.CloudFormationClient.DescribeStackEvents(new DescribeStackEventsRequest() { StackName = StackName });
            if (response != null && response.DescribeStackEventsResult.StackEvents.Count > 0)
            {
                foreach (global::Amazon.CloudFormation.Model.StackEvent stackevent in response.DescribeStackEventsResult.StackEvents)
                {
                    stackEvents.Add(new StackEvents()
                    {
                        EventId = stackevent.EventId,
                        LogicalResourceId = stackevent.LogicalResourceId,
                        Status = stackevent.ResourceStatus,
                        Timestamp = stackevent.Timestamp
                    });

                    if (stackevent.ResourceType == "AWS::CloudFormation::Stack" && stackevent.LogicalResourceId == StackName && stackevent.ResourceStatus == Status.ToString())
                    {
                        break;
                    }
                }
            }
            //Arrange the list according to TimeStamp
            stackEvents.Reverse();
            return stackEvents;
        }


        /// <summary>
        /// Looks for the AMI id first under the appSettings key "AmiId-" plus the lower-cased
        /// region, such as "AmiId-us-east-1". If that is missing, it queries DescribeImages in that
        /// region. The query needs the DefaultAMIDescriptionString setting and filters on a fixed
        /// owner id, Windows, x86_64 and that description. Every failure is written to the console
        /// and yields an empty string.
        /// </summary>
        internal string GetAmazonMachineId(string Region)
        {
            string FinalMachineId = string.Empty;

            //platform == "windows"
            //architecture == "x86_64"
            //owner-id ="801119661308"            
            string configKey = string.Format("{0}{1}", "AmiId-", Region.ToLower());
            // A key that is present but empty counts as missing and triggers the query.
            FinalMachineId = ConfigurationManager.AppSettings[configKey];
            if (string.IsNullOrEmpty(FinalMachineId))
            {
                ConsoleWriter.WriteLine(string.Format("AMI Could not be found in config file for region: {0}, with key {1}. Will query AWS for an AMI", Region.ToLower(), configKey));
                //Get the latest ami
                try
                {
                    string description = ConfigurationManager.AppSettings["DefaultAMIDescriptionString"];
                    if (string.IsNullOrEmpty(description))
                    {
                        ConsoleWriter.WriteLine(string.Format("AMI description string could not be parsed from config file with key {0}", "DefaultAMIDescriptionString"));
                    }
                    else
                    {
                        List<global::Amazon.EC2.Model.Filter> FilterList = new List<global::Amazon.EC2.Model.Filter>();
                        global::Amazon.EC2.Model.Filter fOwnerId = new global::Amazon.EC2.Model.Filter();
                        fOwnerId.Name = "owner-id";
                        fOwnerId.Value = new List<string>() { "801119661308" };
                        FilterList.Add(fOwnerId);

                        global::Amazon.EC2.Model.Filter fPlatform = new global::Amazon.EC2.Model.Filter();
                        fPlatform.Name = "platform";
                        fPlatform.Value = new List<string>() { "windows" };
                        FilterList.Add(fPlatform);

                        global::Amazon.EC2.Model.Filter fArch = new global::Amazon.EC2.Model.Filter();
                        fArch.Name = "architecture";
                        fArch.Value = new List<string>() { "x86_64" };
                        FilterList.Add(fArch);

                        global::Amazon.EC2.Model.Filter fDescription = new global::Amazon.EC2.Model.Filter();
                        fDescription.Name = "description";
                        fDescription.Value = new List<string>() { description };
                        FilterList.Add(fDescription);

                        AmazonEC2Config config = new AmazonEC2Config();
                        config.ServiceURL = "https://ec2." + Region + ".amazonaws.com";
                        // A fresh client is built on each call for the requested region. It is not
                        // cached and does not share EC2Client's endpoint.
                        AmazonEC2 client = AWSClientFactory.CreateAmazonEC2Client(_accessKey, _secretKey, config);
                        global::Amazon.EC2.Model.DescribeImagesResponse drResponse = client.DescribeImages(
                           new global::Amazon.EC2.Model.DescribeImagesRequest()
                           {
                               Filter = FilterList,
                               Owner = new List<string>() { "amazon" }
                           });
                        // Only the first image is used, in the order the service returns them,
                        // since the response is not sorted here.
                        if (drResponse != null && drResponse.DescribeImagesResult.Image.Count > 0)
                        {
                            FinalMachineId = drResponse.DescribeImagesResult.Image[0].ImageId;
                        }
                    }
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex);
                }
            }
            return FinalMachineId;
        }


        /// <summary>
        /// Reads the first stack output, takes the load balancer name from its host, and returns
        /// the public DNS name of the first instance registered with that balancer. If a later step
        /// finds nothing, the raw output value is returned, and with no output at all an empty
        /// string is returned.
        /// </summary>
        public string GetPublicDnsFromStackName(string StackName, int InstanceCount)
        {
            string publicDns = "";
            try
            {
                DescribeStacksResponse dsResponse = CloudFormationClient.DescribeStacks(new DescribeStacksRequest() { StackName = StackName });
                if (dsResponse != null && dsResponse.DescribeStacksResult.Stacks.Count > 0 && dsResponse.DescribeStacksResult.Stacks[0].Outputs.Count > 0)
                {
                    publicDns = dsResponse.DescribeStacksResult.Stacks[0].Outputs[0].OutputValue;
                    CompareInfo ci = CultureInfo.InvariantCulture.CompareInfo;
                    int HTTPPrefixGoesHere = ci.IndexOf(publicDns, ".", CompareOptions.Ordinal);
                    if (HTTPPrefixGoesHere > 0)
                    {
                        // The output must start with a seven-character prefix. If the first dot
                        // comes before position 7, as in "a.b", the length goes negative and
                        // Substring throws ArgumentOutOfRangeException, which reaches the caller.
                        string LoadBalancerName = publicDns.Substring(7, HTTPPrefixGoesHere - 7);
                        int lastIndex = ci.LastIndexOf(LoadBalancerName, "-", CompareOptions.Ordinal);
                        if (lastIndex > 0)
                        {
                            string lbName = LoadBalancerName.Substring(0, lastIndex);
                            global::Amazon.ElasticLoadBalancing.Model.DescribeLoadBalancersResponse lbResponse =
                                ElasticLoadBalanceClient.DescribeLoadBalancers(new global::Amazon.ElasticLoadBalancing.Model.DescribeLoadBalancersRequest()
                                {
                                    LoadBalancerNames = new List<string>() { lbName }
                                });
                            if (lbResponse.DescribeLoadBalancersResult.LoadBalancerDescriptions.Count > 0
                                && lbResponse.DescribeLoadBalancersResult.LoadBalancerDescriptions[0].Instances.Count > 0)
                            {
                                global::Amazon.EC2.Model.DescribeInstancesResponse response = this.EC2Client.DescribeInstances(
                                  new global::Amazon.EC2.Model.DescribeInstancesRequest()
                                  {
                                      InstanceId = new List<string>() { lbResponse.DescribeLoadBalancersResult.LoadBalancerDescriptions[0].Instances[0].InstanceId }
                                  });
                                if (response != null && response.DescribeInstancesResult.Reservation.Count > 0 && response.DescribeInstancesResult.Reservation[0].RunningInstance.Count > 0)
                                {
                                    string machineName = response.DescribeInstancesResult.Reservation[0].RunningInstance[0].PublicDnsName;
                                    publicDns = machineName;
                                }
                            }
                        }
                    }
                }
            }
            catch (global::Amazon.ElasticLoadBalancing.AmazonElasticLoadBalancingException exception)
            {
                throw exception;
            }
            return publicDns;
        }

        public string GetPublicDnsForLoadBalancedSites(string StackName)
        {
            System.Runtime.Caching.ObjectCache cache = System.Runtime.Caching.MemoryCache.Default;
            string cacheToken = string.Format("GetAmazonPublicDns{0}{1}", StackName, _apiTokens.AccessKey);
            string publicDns = cache[cacheToken] as string;

            // if it's not in the cache then go get it.
            if (string.IsNullOrEmpty(publicDns))
            {
                try
                {
                    DescribeStacksResponse dsResponse = this.CloudFormationClient.DescribeStacks(new DescribeStacksRequest() { StackName = StackName });
                    if (dsResponse != null && dsResponse.DescribeStacksResult.Stacks.Count > 0 && dsResponse.DescribeStacksResult.Stacks[0].Outputs.Count > 0)
                    {
                        // The output must be at least seven characters long. A shorter one makes
                        // Substring throw ArgumentOutOfRangeException, which is not caught here.
                        publicDns = dsResponse.DescribeStacksResult.Stacks[0].Outputs[0].OutputValue;
                        publicDns = publicDns.Substring(7, publicDns.Length - 7); //Remove the HTTP:// from the front
                    }

                    // add to the cache - only cache for a very short period. This was added for perf without having to add caching logic to other classes.
                    // It is used in the orchestrator class to fetch the same value multiple times which is an artifacat of how we are sending config data around to other classes.
                    System.Runtime.Caching.CacheItemPolicy policy = new System.Runtime.Caching.CacheItemPolicy();
                    // The 300-second lifetime is absolute: it counts from this store, not from the
                    // last read.
                    policy.AbsoluteExpiration = DateTimeOffset.UtcNow.AddSeconds(300);
                    cache.Set(cacheToken, publicDns, policy);
                }
                catch (global::Amazon.ElasticLoadBalancing.AmazonElasticLoadBalancingException exception)
                {
                    throw exception;
                }
            }
            return publicDns;
        }

        /// <summary>
        /// Finds the stack's load balancer from its first output, the same way
        /// GetPublicDnsFromStackName does, and returns the state of the first instance registered
        /// with it. Stopped is returned when the stack has no output, the balancer name cannot be
        /// derived, the balancer has no instances, or CloudFormation reports that the stack does
        /// not exist.
        /// </summary>
        public InstanceStatus GetHostedServiceStatus(ServiceArguments arguments)
        {
            string publicDns = string.Empty;
            InstanceStatus instanceStatus = InstanceStatus.Stopped;
            try
            {
                /// In order to find out the status, we need to find the Instance Id and then the status of that instance id.
                DescribeStacksResponse dsResponse = CloudFormationClient.DescribeStacks(new DescribeStacksRequest() { StackName = arguments.ComputeArguments.Name });
                if (dsResponse != null && dsResponse.DescribeStacksResult.Stacks.Count > 0 && dsResponse.DescribeStacksResult.Stacks[0].Outputs.Count > 0)
                {
                    publicDns = dsResponse.DescribeStacksResult.Stacks[0].Outputs[0].OutputValue;
                    CompareInfo ci = CultureInfo.InvariantCulture.CompareInfo;
                    int HTTPPrefixGoesHere = ci.IndexOf(publicDns, ".", CompareOptions.Ordinal);
                    if (HTTPPrefixGoesHere > 0)
                    {
                        string LoadBalancerName = publicDns.Substring(7, HTTPPrefixGoesHere - 7);
                        int lastIndex = ci.LastIndexOf(LoadBalancerName, "-", CompareOptions.Ordinal);
                        if (lastIndex > 0)
                        {
                            string lbName = LoadBalancerName.Substring(0, lastIndex);
                            global::Amazon.ElasticLoadBalancing.Model.DescribeLoadBalancersResponse lbResponse =
                                ElasticLoadBalanceClient.DescribeLoadBalancers(new global::Amazon.ElasticLoadBalancing.Model.DescribeLoadBalancersRequest()
                                {
                                    LoadBalancerNames = new List<string>() { lbName }
                                });
                            if (lbResponse.DescribeLoadBalancersResult.LoadBalancerDescriptions.Count > 0
                                && lbResponse.DescribeLoadBalancersResult.LoadBalancerDescriptions[0].Instances.Count > 0)
                            {
                                global::Amazon.EC2.Model.DescribeInstancesResponse response = this.EC2Client.DescribeInstances(
                                  new global::Amazon.EC2.Model.DescribeInstancesRequest()
                                  {
                                      InstanceId = new List<string>() { lbResponse.DescribeLoadBalancersResult.LoadBalancerDescriptions[0].Instances[0].InstanceId }
                                  });
                                if (response != null && response.DescribeInstancesResult.Reservation.Count > 0 && response.DescribeInstancesResult.Reservation[0].RunningInstance.Count > 0)
                                {
                                    // Uses the same direct cast of the EC2 state code as the other
                                    // status methods, so the same numbering rule applies.
                                    instanceStatus = (InstanceStatus)((int)response.DescribeInstancesResult.Reservation[0].RunningInstance[0].InstanceState.Code);
                                }
                            }
                        }
                    }
                }
            }
            catch (global::Amazon.CloudFormation.AmazonCloudFormationException exception)
            {
                // Only a CloudFormation error whose message contains "does not exist", in any
                // letter case, is treated as a missing stack and returns Stopped. Every other
                // error is rethrown.
                if (!exception.Message.ToLower().Contains("does not exist"))
                {
                    throw exception;
                }
            }
            catch (global::Amazon.EC2.AmazonEC2Exception exception)
            {
                throw exception;
            }
            catch (global::Amazon.ElasticLoadBalancing.AmazonElasticLoadBalancingException exception)
            {
                throw exception;
            }
            return instanceStatus;
        }


        /// <summary>
        /// Returns the state of the first instance tagged with the stack name, cast from its EC2
        /// state code, and needs no load balancer. With no tagged instance it reports Stopped. EC2
        /// errors reach the caller.
        /// </summary>
        public InstanceStatus GetHostedServiceStatusFromStack(string StackName)
        {
            InstanceStatus instanceStatus = InstanceStatus.Stopped;
            try
            {
                //Get the InstanceId and check the State
                List<global::Amazon.EC2.Model.Filter> FilterList = new List<global::Amazon.EC2.Model.Filter>();
                global::Amazon.EC2.Model.Filter filter = new global::Amazon.EC2.Model.Filter();
                filter.Name = "tag:aws:cloudformation:stack-name";
                filter.Value = new List<string>() { StackName };
                FilterList.Add(filter);

                global::Amazon.EC2.Model.DescribeInstancesResponse response = this.EC2Client.DescribeInstances(
                   new global::Amazon.EC2.Model.DescribeInstancesRequest()
                   {
                       Filter = FilterList
                   });

                // Only the first instance of the first reservation is read, so in a stack with
                // several instances the others do not affect the result.
                if (response != null && response.DescribeInstancesResult.Reservation.Count > 0 && response.DescribeInstancesResult.Reservation[0].RunningInstance.Count > 0)
                {
                    instanceStatus = (InstanceStatus)((int)response.DescribeInstancesResult.Reservation[0].RunningInstance[0].InstanceState.Code);
                }
            }
            catch (global::Amazon.EC2.AmazonEC2Exception)
            {
                throw;
            }
            return instanceStatus;
        }

        /// <summary>
        /// Builds only the parameters part of a template, from its own resource, with the same
        /// security-group, instance-type and health-check substitutions as CombinedTemplateBody.
        /// The auto-scale parameters token is always replaced by an empty string here. Changes to
        /// the shared tokens or settings have to be made in both methods to keep their outputs in
        /// step.
        /// </summary>
        internal string GetParametersSection(bool CreateSecurityGroup, string InstanceType, bool AutoScale, int InstanceCount)
        {
            string cloudFormationTemplate = Resources.AmzDeployParametersJSON;
            // Add the security group segment but ensure to include the unique security group name if one was provided
            string securityGroupItselfCreate = string.Empty;
            string securityGroup = string.Empty;
            if (CreateSecurityGroup)
            {
                securityGroupItselfCreate = Resources.AmzDeployTellaraSecGrpCreateJSON;
            }
            else
            {
                securityGroup = Resources.AmzDeployTellaraSecGrpJSON;
            }
            cloudFormationTemplate = cloudFormationTemplate.Replace("<%JallavikSecurityGroupToken%>", securityGroup);
            cloudFormationTemplate = cloudFormationTemplate.Replace("<%TellaraSecGrpCreateToken%>", securityGroupItselfCreate);

            // Select and add instance type
            cloudFormationTemplate = cloudFormationTemplate.Replace("<%DefaultEC2InstanceTypeToken%>", InstanceType);

            // Just simple (no autoscale) multiple instance parameters
            string multiweb_inst_parameters = string.Empty;
            multiweb_inst_parameters = Resources.AmzDeployMutlipleInstanceParamsJSON;
            // Uses the same appSettings keys and the same fallbacks (3, 5, 30 and 5) as
            // CombinedTemplateBody.
            string multiweb_inst_healthythreshold = string.IsNullOrWhiteSpace(ConfigurationManager.AppSettings["HealthyThreshold"]) ? "3" : ConfigurationManager.AppSettings["HealthyThreshold"];
            string multiweb_inst_unhealthythreshold = string.IsNullOrWhiteSpace(ConfigurationManager.AppSettings["UnhealthyThreshold"]) ? "5" : ConfigurationManager.AppSettings["UnhealthyThreshold"];
            string multiweb_inst_healthcheckinterval = string.IsNullOrWhiteSpace(ConfigurationManager.AppSettings["HealthCheckInterval"]) ? "30" : ConfigurationManager.AppSettings["HealthCheckInterval"];
            string multiweb_healthchecktimeout = string.IsNullOrWhiteSpace(ConfigurationManager.AppSettings["HealthCheckTimeout"]) ? "5" : ConfigurationManager.AppSettings["HealthCheckTimeout"];
            multiweb_inst_parameters = multiweb_inst_parameters.Replace("<%MultipleInstanceHealthyThresholdToken%>", multiweb_inst_healthythreshold);
            multiweb_inst_parameters = multiweb_inst_parameters.Replace("<%MultipleInstanceUnhealthyThresholdToken%>", multiweb_inst_unhealthythreshold);
            multiweb_inst_parameters = multiweb_inst_parameters.Replace("<%MultipleInstanceIntervalToken%>", multiweb_inst_healthcheckinterval);
            multiweb_inst_parameters = multiweb_inst_parameters.Replace("<%MultipleInstanceHealthCheckTimeoutToken%>", multiweb_healthchecktimeout);

            cloudFormationTemplate = cloudFormationTemplate.Replace("<%MultipleInstanceParametersToken%>", multiweb_inst_parameters);

            // When working with autoscaling a different set of parameters must be injected.
            string autoscale_inst_parameters = string.Empty;

            cloudFormationTemplate = cloudFormationTemplate.Replace("<%AutoScaleInstanceParametersToken%>", autoscale_inst_parameters);

            return cloudFormationTemplate;
        }

    }
}
