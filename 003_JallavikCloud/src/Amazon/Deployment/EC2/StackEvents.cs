/*
 * Plain holder for one stack event: its identifier, logical resource, status text and timestamp.
 */
namespace Jallavik.Cloud.Amazon.Deployment.EC2
{
    using System;

    public class StackEvents
    {
        public string EventId { get; set; }
        public string LogicalResourceId { get; set; }
        public string Status { get; set; }
        public DateTime Timestamp { get; set; }
    }
}
