namespace Jallavik.Cms.Extensibility
{
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;

    using Jallavik.Cms.CoreService;

    /// <summary>
    /// Links CMS Load Balancer events into your service code.
    /// Overriding a method from this class is equivalent to subscribing to an event.
    /// </summary>
    public abstract class LoadBalancerNotificationStrategy : StrategyBase
    {
        /// <summary>
        /// Protected. Only subclasses are created.
        /// </summary>
        protected LoadBalancerNotificationStrategy()
        {
        }

        /// <summary>
        /// Load Balancer side triggered. Fires before a Load Balancer run starts.
        /// </summary>
        /// <param name="files">List of files to be uploaded.</param>
        /// <param name="profile">The load balance profile that caused the load balance to run.</param>
        public virtual void OnBeforeRunStart(List<LoadBalancedFile> files, LoadBalanceProfile profile) { }

        /// <summary>
        /// Load Balancer side triggered. Fires anytime an error occurs that results in the load balance ending in an error state.
        /// </summary>
        /// <param name="ex">The exception.</param>
        /// <param name="files">List of files being uploaded.</param>
        /// <param name="profile">The load balance profile that caused the load balance to run.</param>
        public virtual void OnAfterRunError(Exception ex, List<LoadBalancedFile> files, LoadBalanceProfile profile) { }
        
        /// <summary>
        /// Load Balancer side triggered. Fires after run completes successfully.
        /// </summary>
        /// <param name="files">List of uploaded files.</param>
        /// <param name="profile">The load balance profile that caused the load balance to run.</param>
        public virtual void OnAfterRunComplete(List<LoadBalancedFile> files, LoadBalanceProfile profile) { }
    }
}
