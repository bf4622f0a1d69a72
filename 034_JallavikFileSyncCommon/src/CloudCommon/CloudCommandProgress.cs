using System;

namespace Jallavik.Cloud
{
    /// <summary>The kind of a cloud command's progress message.</summary>
    public enum Category
    {
        Normal = 0,
    }

    /// <summary>
    /// One progress message of a cloud command (deployment, provisioning, package build), with the
    /// service's operation and tracking ids when the message comes from a service call.
    /// </summary>
    [Serializable]
    public class CloudCommandProgressEventArgs : EventArgs
    {
        public CloudCommandProgressEventArgs(string message, Category category, string svcOperationId, string svcTrackingId)
        {
            Message = message;
            Category = category;
            OperationId = svcOperationId;
            TrackingId = svcTrackingId;
        }

        public string Message { get; private set; }
        public Category Category { get; private set; }
        public string OperationId { get; private set; }
        public string TrackingId { get; private set; }
    }
}
