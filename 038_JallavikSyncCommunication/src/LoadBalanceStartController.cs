/*
 * Switches load balancing on or off for a profile. File watcher event handling is toggled first.
 * Then the shared LoadBalanceSync.StopLoadBalancing flag and the queue input timer are changed.
 * Starting clears the flag and then starts the timer. Stopping sets the flag, waits a bounded time
 * for a balancer that is still running, stops the timer and finally empties the queue for the
 * profile.
 */
using Jallavik.FileSync.Common;
using System;
using System.Threading;

namespace Jallavik.Sync.Communication
{
    internal static class LoadBalanceStartController
    {
        /// <summary>
        /// Handles stop->start logic.
        /// </summary>
        internal static void ActuallyStopOrStartLoadBalancing(bool enable, String clientName, ILoadBalancingProfile profile)
        {
            DebugWriter.MarkMethodEntry(DebugWriter.LineType.LOADBALANCE, false, enable, clientName, profile);
            // The finally block writes the completion marker even when toggling the watcher, or
            // the start or stop step, throws.
            try
            {
                // The watcher is switched with the same enable value in both directions, before
                // any flag or timer changes.
                LoadBalanceSync.EnableFileWatcherEventHandling(enable, profile);

                if (!enable)
                {
                    StopLoadBalancing(clientName, profile);
                }
                else
                {
                    StartLoadBalancing(clientName, profile);
                }
            } finally
            {
                DebugWriter.MarkMethodCompletion(DebugWriter.LineType.LOADBALANCE, false);
            }
        }

        private static void StartLoadBalancing(String clientName, ILoadBalancingProfile profile)
        {
            DebugWriter.MarkMethodEntry(DebugWriter.LineType.LOADBALANCE, false, clientName, profile);
            // Always do this first, because of the "stale" logic
            // which assumes the stop is permanent if this flag
            // is set (i.e. value is 'true')
            LoadBalanceSync.StopLoadBalancing = false;

            DebugWriter.WriteLine(DebugWriter.LineType.LOADBALANCE, string.Format("Set StopLoadBalancing to False for a profile (IsNull={0}) for client '{1}'", (profile == null), clientName));

            LoadBalanceQueue.StartQueueInputTimer(profile);
            DebugWriter.WriteLine(DebugWriter.LineType.LOADBALANCE, string.Format("Started LoadBalanceQueue input timer for a profile (IsNull={0}) for client '{1}'", (profile == null), clientName));
        }

        private static void StopLoadBalancing(String clientName, ILoadBalancingProfile profile)
        {
            DebugWriter.MarkMethodEntry(DebugWriter.LineType.LOADBALANCE, false, clientName, profile);
            // The flag is raised before the wait below, so the wait only covers a run that is
            // still going after the stop was signalled.
            LoadBalanceSync.StopLoadBalancing = true;

            DebugWriter.WriteLine(DebugWriter.LineType.LOADBALANCE, string.Format("Set StopLoadBalancing to True for a profile (IsNull={0}) for client '{1}'", (profile == null), clientName));

            // Technote: While we're still being added, let's wait before
            // emptying the queue because we're wanting this guy to die off
            // cleanly.
            if (LoadBalancerStatus.IsLoadBalancerRunningAfterStopSignal())
            {
                // Polls every 500 ms. With a configured timeout of 30 seconds, the loop breaks at
                // the first poll whose elapsed time exceeds 30, about 30.5 seconds at most. The
                // timer is then stopped and the queue emptied anyway.
                DateTime start = DateTime.UtcNow;
                _setLibraryLoadBalancingRunWriter.WriteLine(DebugWriter.LineType.LOADBALANCE, "Waiting for the load balancer to stop running.");
                while (LoadBalancerStatus.IsLoadBalancerRunningAfterStopSignal())
                {
                    Thread.Sleep(500);
                    TimeSpan ts = DateTime.UtcNow - start;
                    if (ts.TotalSeconds > CommonConfig.LBServerStopWaitTimeoutSecs())
                    {
                        _setLibraryLoadBalancingRunWriter.WriteLine(DebugWriter.LineType.LOADBALANCE,
                            string.Format("LB stop wait time exceeded {0} seconds, continuing without further wait.",
                            CommonConfig.LBServerStopWaitTimeoutSecs()));
                        break;
                    }
                }

            }

            // The input timer is stopped before the queue is emptied, so that the timer does not
            // feed the queue after it has been cleared.
            LoadBalanceQueue.StopQueueInputTimer(profile);
            DebugWriter.WriteLine(DebugWriter.LineType.LOADBALANCE, string.Format("Stopped LoadBalanceQueue input timer for a profile (IsNull={0}) for client '{1}'", (profile == null), clientName));

            LoadBalanceSync.EmptyQueue(profile);
        }

        /// <summary>
        /// Local class variable to make this more light weight.
        /// </summary>
        private static NonVerboseWriter _setLibraryLoadBalancingRunWriter = NonVerboseWriter.GetNewInstance(1, WriterType.Event);

    }
}
