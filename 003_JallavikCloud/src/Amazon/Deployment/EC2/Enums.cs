using Amazon.CloudFormation;
using Amazon.EC2;
using System.Collections.Generic;

namespace Jallavik.Cloud.Amazon.Deployment.EC2
{
    /// <summary>
    /// Gets the instance status.  See Amazon documentation for number.  Use the number to get the instance status.
    /// </summary>
    public enum InstanceStatus
    {
        /// <summary>
        /// Gets the Pending instance status value.
        /// </summary>
        Pending = 0,

        /// <summary>
        /// Gets the ShuttingDown instance status value.
        /// </summary>
        ShuttingDown = 32,

        /// <summary>
        /// Gets the Running instance status value.
        /// </summary>
        Running = 16,

        /// <summary>
        /// Gets the Terminated instance status value.
        /// </summary>
        Terminated = 0x30,

        /// <summary>
        /// Gets the Stopping instance status value.
        /// </summary>
        Stopping = 0x40,

        /// <summary>
        /// Gets the Stopped instance status value.
        /// </summary>
        Stopped = 80
    }
    
    /// <summary>
    /// Defines the stack status values.
    /// </summary>
    public enum StackStatus
    {
        /// <summary>
        /// The creation of the stack is in progress. 
        /// </summary>
        CREATE_IN_PROGRESS,

        /// <summary>
        /// The creation of the stack has successfully been completed. 
        /// </summary>
        CREATE_COMPLETE,

        /// <summary>
        /// The creation of the stack has failed.
        /// </summary>
        CREATE_FAILED,

        /// <summary>
        /// Stack update has completed successfully. 
        /// </summary>
        UPDATE_COMPLETE,

        /// <summary>
        /// Stack update is in progress. 
        /// </summary>
        UPDATE_IN_PROGRESS,

        /// <summary>
        /// Stack update has failed.
        /// </summary>
        UPDATE_FAILED,

        /// <summary>
        /// The deletion of the stack is in progress.
        /// </summary>
        DELETE_IN_PROGRESS,

        /// <summary>
        /// The deletion of the stack has failed.
        /// </summary>
        DELETE_FAILED,

        /// <summary>
        /// The deletion of the stack has successfully been completed.
        /// </summary>
        DELETE_COMPLETED
    }
}
