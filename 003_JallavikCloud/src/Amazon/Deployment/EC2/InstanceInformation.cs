/*
 * Plain holder for an EC2 instance's identifier, public DNS name and status.
 */
namespace Jallavik.Cloud.Amazon.Deployment.EC2
{
    public class InstanceInformation
    {
        public string PublicDns { get; set; }
        public string InstanceId { get; set; }
        public InstanceStatus Status { get; set; }
    }
}
