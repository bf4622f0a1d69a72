namespace Jallavik.Sync.Communication
{
    using System.Linq;
    using System.ServiceModel;

    using Jallavik.FileSync.Common;

    /// <summary>
    /// Class responsible to track the User requested stop operations status.
    /// </summary>
    public static class LoadBalancerStatus
    {
        private static NonVerboseWriter _nonVerboseLogWriter = NonVerboseWriter.GetNewInstance(5);

        /// <summary>
        /// Method that answers the question, should LB still be running or graceful stopped.
        /// </summary>
        /// <returns>True if yes, False if allowed to be stopped.</returns>
        public static bool IsLoadBalancerRunningAfterStopSignal()
        {
            // Running can be reported as false only while a stop is requested, and only if work is
            // paused or no load balancing work is in progress.
            if (LoadBalanceSync.StopLoadBalancing)
            {
                if (WorkPausedBeforeLBQueueSyncRunsAgain ||
                    !ServiceSyncStatus.LoadBalanceQueue.CurrentlyDoingLBWork)
                {
                    return false;
                }
            }

            // Logged only when level 3 is allowed and the method is about to report that load
            // balancing is still running.
            if (LogLevel.Allowed(3))
            {
                _nonVerboseLogWriter.WriteLine(
                        WriterCategories.Join("warning", "loadbalance"),
                        string.Format(
                            "StopLoadBalancing={0}, WorkPausedBeforeLBQueueSyncRunsAgain={1}, CurrentlyDoingLBWork={2}",
                            LoadBalanceSync.StopLoadBalancing, WorkPausedBeforeLBQueueSyncRunsAgain, ServiceSyncStatus.LoadBalanceQueue.CurrentlyDoingLBWork),
                        3);
            }

            return true;
        }

        /// <summary>
        /// Stores the user called Pause and Stop load balancing information.
        /// </summary>
        internal static bool WorkPausedBeforeLBQueueSyncRunsAgain
        {
            // Plain auto-property with no synchronisation; it is read by the stop check above.
            get;
            set;
        }
    }
}
