/*
 * Keeps failed load-balanced sync requests in a static in-memory queue and retries them on a
 * timer. The static constructor creates the timer only if retries are enabled in configuration at
 * that moment. Each tick takes a snapshot of the queue length, dequeues that many items, re-probes
 * the servers that did not respond last time, and hands any result to the item's own controller.
 * Items are requeued when the probe returns null or throws, until their retry counter passes 15.
 * Other code adds items through AddToQueue, and Dispose stops the timer.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Microsoft.Synchronization;
using Microsoft.Synchronization.Files;
using Jallavik.Sync.Framework;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.DataConfiguration;
using System.Threading;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// Carries everything needed to replay one failed sync: the probe result, the parameters, the
    /// configuration and the controller that runs the sync again.
    /// </summary>
    [Serializable()]
    [DataContract]
    internal class FailedLoadBalanceSyncDetail
    {
        /// <summary>
        /// Raised before each attempt, and the item is dropped once it is above 15, so an item that
        /// enters at 0 gets at most 16 attempts.
        /// </summary>
        [DataMember]
        internal int RetryCounter { get; set; }
        /// <summary>
        /// Only its NonRespondingServers list is read here, as the set of servers to probe again.
        /// </summary>
        [DataMember]
        internal LoadBalancerServerConnectResponse ConnectResponse { get; set; }
        [DataMember]
        internal LoadBalancerParameters LoadBalParameters { get; set; }
        [DataMember]
        internal ServiceSpecificConfigData ConfigData { get; set; }
        [DataMember]
        internal LoadBalancerSyncController Controller { get; set; }
    }

    public class FailedLoadBalanceSyncHandler
    {
        /// <summary>
        /// Static and shared by the timer callback and by AddToQueue callers, so every access goes
        /// through _failedLBRequestsQueueSyncLock.
        /// </summary>
        private static Queue<FailedLoadBalanceSyncDetail> _failedLBRequestsQueue = new Queue<FailedLoadBalanceSyncDetail>();
        private static object _failedLBRequestsQueueSyncLock = new object();
        private static ReliableTimer _syncRetryTimer = null;
        /// <summary>
        /// True while a tick is draining the queue, so a tick that fires before the previous one
        /// ends returns at once.
        /// </summary>
        private static bool _retryingSync = false;

        /// <summary>
        /// Runs once, before the type is first used, so the decision to create the timer is made
        /// only then; a later configuration change neither starts nor stops it.
        /// </summary>
        static FailedLoadBalanceSyncHandler()
        {
            if (_syncRetryTimer == null && CommonConfig.RetryFailedLBSyncs())
            {
                _syncRetryTimer = new ReliableTimer(0);
                //---- every 15 mins
                _syncRetryTimer.Interval = 900000;
                _syncRetryTimer.CallBack = new TimerCallback(_syncRetryTimer_Elapsed);
                _syncRetryTimer.Start(null);
                ConsoleWriter.WriteLine(LoadBalanceConstants.LoadBalCategory, "Started _syncRetryTimer");
            }
        }

        private static void _syncRetryTimer_Elapsed(Object state)
        {
            // Lowers the priority of the thread running the callback so that retries give way to
            // other work.
            Thread.CurrentThread.Priority = ThreadPriority.BelowNormal;

            // The configuration is checked again on every tick, so turning retries off pauses
            // processing without stopping the timer.
            if(!CommonConfig.RetryFailedLBSyncs())
            {
                return;
            }

            if (_retryingSync)
            {
                //---- already the process of retrying
                return;
            }

            // A cheap check under the lock, so an empty queue costs no logging and does not set
            // the busy flag.
            lock (_failedLBRequestsQueueSyncLock)
            {
                if (_failedLBRequestsQueue.Count == 0)
                {
                    return;
                }
            }

            DebugWriter.WriteLine(LoadBalanceConstants.LoadBalCategory, "Going to process failed LB retry queue");

            _retryingSync = true;
            FailedLoadBalanceSyncDetail detail = null;

            try
            {
                // The count is taken once, so items requeued during this pass wait for the next
                // tick. For example, with 3 items queued and one requeued, the loop still runs 3
                // times.
                int count = 0;
                lock (_failedLBRequestsQueueSyncLock)
                {
                    count = _failedLBRequestsQueue.Count;
                }
                for (int i = 0; i < count; i++)
                {
                    // The lock covers only Dequeue, so AddToQueue callers are not blocked while a
                    // slow network probe runs.
                    lock (_failedLBRequestsQueueSyncLock)
                    {
                        detail = _failedLBRequestsQueue.Dequeue();
                    }
                    ProcessQueueItem(detail);
                }

            }
            catch (Exception xcp)
            {
                // An exception here ends the pass, and items not yet dequeued stay in the queue
                // for the next tick.
                ConsoleWriter.WriteLine(xcp);
            }
            finally
            {
                // Clearing the flag in finally keeps one failed pass from blocking every later
                // tick.
                _retryingSync = false;
            }
        }

        private static void ProcessQueueItem(FailedLoadBalanceSyncDetail detail)
        {
            if(!CommonConfig.RetryFailedLBSyncs())
            {
                return;
            }

            // The item is dropped, not requeued. A counter of 16 comes from an item whose 16th
            // attempt got a null probe result and was put back.
            if (detail == null || detail.RetryCounter > 15)
            {
                DebugWriter.WriteLine(LoadBalanceConstants.LoadBalCategory, string.Format("Skipping retry because detail is NULL or exceeds 15 retries. {0}", StateExtractor.GetPropertyValues(detail)));
                return;
            }

            DebugWriter.WriteLine(LoadBalanceConstants.LoadBalCategory, string.Format("Processing retry queue item: {0}", StateExtractor.GetPropertyValues(detail)));

            try
            {
                // The counter is raised before the attempt, so the value passed to the controller
                // counts this attempt as well.
                detail.RetryCounter += 1;
                LoadBalancerServerConnectChecker checker = new LoadBalancerServerConnectChecker();
                // Only the servers that failed before are probed again, against the database named
                // in the item's configuration.
                LoadBalancerServerConnectResponse connectResponse = checker.GetLiveRespondingLBServers(detail.ConfigData.Database, detail.ConnectResponse.NonRespondingServers);

                if(connectResponse != null)
                {
                    DebugWriter.WriteLine(LoadBalanceConstants.LoadBalCategory, string.Format("Going to: ExecuteSyncForRespondingPeerLBServers(). RespondingServers={0}", StateExtractor.GetPropertyValues(connectResponse.RespondingServers, 1)));

                    // The controller receives the fresh probe result and runs the sync again for
                    // the servers that now respond.
                    detail.Controller.ExecuteSyncForRespondingPeerLBServers(detail.LoadBalParameters, connectResponse, detail.ConfigData, detail.RetryCounter);

                    DebugWriter.WriteLine(LoadBalanceConstants.LoadBalCategory, "Processed retry queue item successfully.");
                }
                else
                {

                    DebugWriter.WriteLine(LoadBalanceConstants.LoadBalCategory, "Adding item back to queue as LoadBalancerServerConnectResponse=NULL.");
                    // Requeued whatever the counter is; the check at the top of the next pass
                    // drops the item once the counter is above 15.
                    AddToQueue(detail);
                }
            }
            catch (Exception xcp)
            {
                ConsoleWriter.WriteLine(xcp);
                // On an exception the item is requeued only while the counter, already raised, is
                // still 15 or less.
                if (detail != null && detail.RetryCounter <= 15)
                {
                    AddToQueue(detail);
                }
            }
        }

        /// <summary>
        /// When retries are disabled, the item is dropped without any log entry.
        /// </summary>
        internal static void AddToQueue(FailedLoadBalanceSyncDetail detail)
        {
            if (!CommonConfig.RetryFailedLBSyncs())
            {
                return;
            }

            lock (_failedLBRequestsQueueSyncLock)
            {
                _failedLBRequestsQueue.Enqueue(detail);
                DebugWriter.WriteLine(LoadBalanceConstants.LoadBalCategory, string.Format("Added failed item to retry queue: {0}", StateExtractor.GetPropertyValues(detail)));
            }
        }

        /// <summary>
        /// Only the timer is disposed; items still in the queue stay in memory and are not
        /// processed.
        /// </summary>
        public static void Dispose()
        {
            if (_syncRetryTimer != null)
            {
                _syncRetryTimer.Dispose();
            }
        }
    }
}
