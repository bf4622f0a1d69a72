/*
 * Collects diagnostic records from the service's sync providers, load-balance queue, file watcher,
 * queue work handler, BaseDrareZa-family sync states and load-balance service into one static
 * list, and hands that list in batches to subscribers of DiagnosticsDetailsCreatedEvent. Start
 * subscribes this class's instance handlers to those components' static events, and Stop detaches
 * them again. Each handler acts only while the outgoing event has a subscriber: it turns its
 * arguments into a DiagnosticsDetail and appends it to the shared list under
 * _diagnosticsDetailsSyncLock. A caller then invokes PushDiagnosticsEvent, which raises the event
 * with the list and empties it, and can use HaveAnythingToPush and PushingDiagnosticsEvent to
 * decide whether to push. Details therefore accumulate only after Start has run and at least one
 * subscriber exists.
 */
namespace Jallavik.WindowsServices.Core
{
    using Jallavik.FileSync.Common;
    using Jallavik.FileSync.Framework;
    using Jallavik.Sync.Communication;
    using Jallavik.Sync.SyncServices;
    using Microsoft.Synchronization;
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Threading;

    /// <summary>
    /// This class handles the actual creation and disposal of the event handlers (so that other 
    /// processes can subscribe to timer events for updating Diagnostics info).  Also contains a 
    /// large number of event handlers and a single event for creation of diagnostic information.
    /// </summary>
    public class ServiceEventHandler
    {
        /// <summary>
        /// Is True if the event handlers have been created
        /// </summary>
        private static bool _eventHandlersCreated = false;

        /// <summary>
        /// Shared buffer of pending details. Every handler appends to it and PushDiagnosticsEvent
        /// drains it. Every read or write in this class happens while holding
        /// _diagnosticsDetailsSyncLock, because the handlers can be called from whatever threads
        /// raise the source events.
        /// </summary>
        private static List<DiagnosticsDetail> _diagnosticsDetails = new List<DiagnosticsDetail>();

        /// <summary>
        /// Private lock object guarding _diagnosticsDetails. It is only ever taken through
        /// Monitor.Enter with a lockAcquired flag, so the matching Exit runs only when the lock was
        /// really obtained.
        /// </summary>
        private static Object _diagnosticsDetailsSyncLock = new Object();

        /// <summary>
        /// Set for the duration of a PushDiagnosticsEvent call and read without the lock by
        /// PushingDiagnosticsEvent. It is used to turn away a second push that starts while one is
        /// already running.
        /// </summary>
        private static bool _diagnosticsEventPushTimerInProgress = false;

        /// <summary>
        /// Event called by the event handlers here (when they're created), raised by the
        /// Timer event, which has the current diagnostic state of the service.
        /// </summary>
        public static event Action<List<DiagnosticsDetail>> DiagnosticsDetailsCreatedEvent;

        /// <summary>
        /// Raises DiagnosticsDetailsCreatedEvent
        /// </summary>
        /// <param name="details">Current diagnostic state of service</param>
        public static void RaiseDiagnosticsDetailsCreatedEvent(List<DiagnosticsDetail> details)
        {
            // Copying the delegate to a local first means the null check and the call see the same
            // invocation list, even if the last subscriber detaches in between.
            var detailsCreatedEvent = DiagnosticsDetailsCreatedEvent;
            if (detailsCreatedEvent != null)
            {
                // When the event has several subscribers and one of them throws, the subscribers
                // after it in the invocation list are not called. The exception is logged here
                // rather than passed on, so PushDiagnosticsEvent still goes on to clear the list.
                try
                {
                    detailsCreatedEvent(details);
                }
                catch (Exception e)
                {
                    ConsoleWriter.WriteLine(e);
                }
            }
        }

        /// <summary>
        /// Checks if PushDiagnosticsEvent is in progress
        /// </summary>
        /// <returns>True if currently in progress</returns>
        public static bool PushingDiagnosticsEvent()
        {
            // This read takes no lock. It reports true from the moment a push sets the flag,
            // including while that push is still waiting for the list lock, until its outer
            // finally resets the flag.
            return _diagnosticsEventPushTimerInProgress;
        }

        /// <summary>
        /// Checks if the details list has any items that we need to push.
        /// </summary>
        /// <returns>True if the details list contains items</returns>
        public static bool HaveAnythingToPush()
        {
            bool lockAcquired = false;
            try
            {
                // The lock is held while the shared list is examined, so the answer reflects a
                // consistent state of the list. A handler may add an item right after the lock is
                // released, so the result can be out of date by the time the caller acts on it.
                Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);
                return global::Jallavik.Sync.Framework.Safe.List(_diagnosticsDetails);
            }
            finally
            {
                if (lockAcquired)
                {
                    Monitor.Exit(_diagnosticsDetailsSyncLock);
                }
            }
        }

        /// <summary>
        /// Pushes out the current diagnostics state of the service and then clears off the
        /// service diagnostics state.
        /// </summary>
        public static void PushDiagnosticsEvent()
        {
            // If another push is already running, this call returns without raising anything. Its
            // pending details are not lost: they stay in the list for the next push.
            if (_diagnosticsEventPushTimerInProgress)
            {
                return;
            }

            // The flag is set before the lock is requested, so PushingDiagnosticsEvent already
            // reports true while this call waits for handlers to release the lock.
            _diagnosticsEventPushTimerInProgress = true;

            try
            {
                bool lockAcquired = false;
                try
                {
                    // Holding the lock across both the raise and the Clear means no handler can
                    // add a detail between the two. Without it, a detail added in that gap would
                    // be removed without ever being delivered.
                    Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);

                    // Subscribers receive the shared list object itself, not a copy. Because the
                    // list is emptied as soon as they return, a subscriber that wants to keep the
                    // details must copy them during this call.
                    RaiseDiagnosticsDetailsCreatedEvent(_diagnosticsDetails);

                    // Runs even when a subscriber threw, because
                    // RaiseDiagnosticsDetailsCreatedEvent catches and logs the exception. A failed
                    // delivery therefore still discards the batch.
                    _diagnosticsDetails.Clear();
                }
                finally
                {
                    if (lockAcquired)
                    {
                        Monitor.Exit(_diagnosticsDetailsSyncLock);
                    }
                }
            }
            finally
            {
                // Resetting the flag in a finally block keeps a failed push from leaving it stuck
                // at true. A stuck flag would make every later PushDiagnosticsEvent call return
                // without doing anything.
                _diagnosticsEventPushTimerInProgress = false;
            }
        }

        /// <summary>
        /// Creates all the event handlers.
        /// </summary>
        public void Start()
        {
            // The guard flag is static, so only the first Start call on any instance subscribes.
            // Stop never resets the flag, so calling Start again after Stop returns here without
            // subscribing anything.
            if (_eventHandlersCreated)
            {
                return;
            }
            try
            {
                // Create Event Handlers

                InitiatingServerLocalFileSyncProviderState.FileSyncProviderEvent +=  new Action<string, DateTime, bool>(InitiatingServerLocalFileSyncProvider_FileSyncProviderEvent);
                // Each subscription binds an instance method, so the delegate records this
                // particular object as its target. The source events are static, so they keep that
                // object reachable for as long as the subscription lasts.
                PeerServerRemoteFileSyncProviderState.FileSyncProviderEvent +=  new Action<string, DateTime, bool>(PeerServerRemoteFileSyncProvider_FileSyncProviderEvent);
                InitiatingServerRemoteFileSyncProviderState.FileSyncProviderEvent +=  new Action<string, DateTime, bool>(InitiatingServerRemoteFileSyncProvider_FileSyncProviderEvent);
                PeerServerLocalFileSyncProviderState.FileSyncProviderEvent +=  new Action<string, DateTime, bool>(PeerServerLocalFileSyncProvider_FileSyncProviderEvent);

                // Five queue events are bound here. Each one produces its own kind of detail:
                // progress steps with pause flags, work start, work end, work-queue count and
                // waiting-data count.
                LoadBalanceQueue.LoadBalancerQueueProgressEvent +=  new Action<LoadBalanceQueueEvent, DateTime, LoadBalancerWorkPauseFlags>(LoadBalanceQueue_LoadBalancerQueueProgressEvent);
                LoadBalanceQueue.DoWorkStartEvent +=  new Action<DateTime>(LoadBalanceQueue_DoWorkStartEvent);
                LoadBalanceQueue.DoWorkEndEvent +=  new Action<DateTime>(LoadBalanceQueue_DoWorkEndEvent);
                LoadBalanceQueue.WorkQueueCountChangedEvent +=  new Action<int, DateTime>(LoadBalanceQueue_WorkQueueCountChangedEvent);
                LoadBalanceQueue.QueuedWaitingDataCountChangedEvent +=  new Action<int, DateTime>(LoadBalanceQueue_QueuedWaitingDataCountChangedEvent);

                // File-system notifications that the load-balance file watcher has handled are
                // recorded as FileWatcher details.
                LBFileWatcherEventHandler.FileWatcherEventHandledEvent +=  new Action<FileSystemEventArgs, DateTime>(LBFileWatcherEventHandler_FileWatcherEventHandledEvent);

                // The started and completed events of a load-balance sync become LoadBalanceSync
                // and LoadBalanceSyncComplete details, each carrying the server name.
                LoadBalancerQueueWorkHandler.LoadBalancerSyncStartedEvent +=  new Action<string, List<LoadBalanceQueuedFile>, DateTime>(LoadBalancerQueueWorkHandler_LoadBalancerSyncStartedEvent);
                LoadBalancerQueueWorkHandler.LoadBalancerSyncCompletedEvent +=  new Action<string, DateTime>(LoadBalancerQueueWorkHandler_LoadBalancerSyncCompletedEvent);

                // The Classic and HashMode states raise progress and state-change events with
                // different argument types from two namespaces. Each type gets its own small
                // adapter method, and both adapters feed one shared builder.
                BaseDrareZa.SyncStartedEvent +=  new Action<string, DateTime>(DrareZa_SyncStartedEvent);
                DrareZaClassicState.SyncStagedProgressEvent +=  new Action<string, SyncStagedProgressEventArgs, DateTime>(DrareZaClassicState_SyncStagedProgressEvent);
                DrareZaClassicState.SyncOrchestratorStateChangedEvent +=  new Action<string, SyncOrchestratorStateChangedEventArgs, DateTime>(DrareZaClassicState_SyncOrchestratorStateChangedEvent);
                DrareZaHashModeState.SyncStagedProgressEvent +=  new Action<string, Microsoft.Synchronization.Extended.SyncStagedProgressEventArgs, DateTime>(DrareZaHashModeState_SyncStagedProgressEvent);
                DrareZaHashModeState.SyncOrchestratorStateChangedEvent +=  new Action<string, Microsoft.Synchronization.Extended.SyncOrchestratorStateChangedEventArgs, DateTime>(DrareZaHashModeState_SyncOrchestratorStateChangedEvent); 
                BaseDrareZa.SyncFinishedEvent +=  new Action<string, DateTime>(DrareZa_SyncFinishedEvent);
                BaseDrareZa.SyncAbortCalledEvent +=  new Action<string>(DrareZa_SyncAbortCalledEvent);
                BaseDrareZa.DetectingChangesEvent +=  new Action<string, DateTime>(DrareZa_DetectingChangesEvent);

                // Calls that enable or disable library load balancing are recorded along with the
                // client name and the resulting status.
                SyncLoadBalanceService.SetLibraryLoadBalancingCalledEvent +=  new Action<string, DateTime, EnableOrDisableLoadBalancingStatus>(SyncLoadBalanceService_SetLibraryLoadBalancingCalledEvent);
            }
            catch (Exception e)
            {
                // Only the exception is logged. Any subscriptions made before the failing line
                // stay in place, and the ones after it are skipped.
                ConsoleWriter.WriteLine(e);
            }
            finally
            {
                // The flag is set in finally, so it becomes true even after a partial failure.
                // Later Start calls will not retry the subscriptions that were skipped.
                _eventHandlersCreated = true;
            }
        }

        /// <summary>
        /// Frees the event handlers.
        /// </summary>
        public void Stop()
        {
            try
            {
                // Removing a new delegate works because delegate equality compares both the target
                // object and the method. This means only the instance whose Start made the
                // subscriptions can remove them, and removing one that was never added has no
                // effect.
                InitiatingServerLocalFileSyncProviderState.FileSyncProviderEvent -=  new Action<string, DateTime, bool>(InitiatingServerLocalFileSyncProvider_FileSyncProviderEvent);
                PeerServerRemoteFileSyncProviderState.FileSyncProviderEvent -=  new Action<string, DateTime, bool>(PeerServerRemoteFileSyncProvider_FileSyncProviderEvent);
                InitiatingServerRemoteFileSyncProviderState.FileSyncProviderEvent -=  new Action<string, DateTime, bool>(InitiatingServerRemoteFileSyncProvider_FileSyncProviderEvent);
                PeerServerLocalFileSyncProviderState.FileSyncProviderEvent -=  new Action<string, DateTime, bool>(PeerServerLocalFileSyncProvider_FileSyncProviderEvent);

                LoadBalanceQueue.LoadBalancerQueueProgressEvent -=  new Action<LoadBalanceQueueEvent, DateTime, LoadBalancerWorkPauseFlags>(LoadBalanceQueue_LoadBalancerQueueProgressEvent);
                LoadBalanceQueue.DoWorkStartEvent -=  new Action<DateTime>(LoadBalanceQueue_DoWorkStartEvent);
                LoadBalanceQueue.DoWorkEndEvent -=  new Action<DateTime>(LoadBalanceQueue_DoWorkEndEvent);
                LoadBalanceQueue.WorkQueueCountChangedEvent -=  new Action<int, DateTime>(LoadBalanceQueue_WorkQueueCountChangedEvent);
                LoadBalanceQueue.QueuedWaitingDataCountChangedEvent -=  new Action<int, DateTime>(LoadBalanceQueue_QueuedWaitingDataCountChangedEvent);

                LBFileWatcherEventHandler.FileWatcherEventHandledEvent -=  new Action<FileSystemEventArgs, DateTime>(LBFileWatcherEventHandler_FileWatcherEventHandledEvent);

                LoadBalancerQueueWorkHandler.LoadBalancerSyncStartedEvent -=  new Action<string, List<LoadBalanceQueuedFile>, DateTime>(LoadBalancerQueueWorkHandler_LoadBalancerSyncStartedEvent);
                LoadBalancerQueueWorkHandler.LoadBalancerSyncCompletedEvent -=  new Action<string, DateTime>(LoadBalancerQueueWorkHandler_LoadBalancerSyncCompletedEvent);

                BaseDrareZa.SyncStartedEvent -=  new Action<string, DateTime>(DrareZa_SyncStartedEvent);
                DrareZaClassicState.SyncStagedProgressEvent -=  new Action<string, SyncStagedProgressEventArgs, DateTime>(DrareZaClassicState_SyncStagedProgressEvent);
                DrareZaClassicState.SyncOrchestratorStateChangedEvent -=  new Action<string, SyncOrchestratorStateChangedEventArgs, DateTime>(DrareZaClassicState_SyncOrchestratorStateChangedEvent);
                DrareZaHashModeState.SyncStagedProgressEvent -=  new Action<string, Microsoft.Synchronization.Extended.SyncStagedProgressEventArgs, DateTime>(DrareZaHashModeState_SyncStagedProgressEvent);
                DrareZaHashModeState.SyncOrchestratorStateChangedEvent -=  new Action<string, Microsoft.Synchronization.Extended.SyncOrchestratorStateChangedEventArgs, DateTime>(DrareZaHashModeState_SyncOrchestratorStateChangedEvent);
                BaseDrareZa.SyncFinishedEvent -=  new Action<string, DateTime>(DrareZa_SyncFinishedEvent);
                BaseDrareZa.SyncAbortCalledEvent -=  new Action<string>(DrareZa_SyncAbortCalledEvent);
                BaseDrareZa.DetectingChangesEvent -=  new Action<string, DateTime>(DrareZa_DetectingChangesEvent);

                SyncLoadBalanceService.SetLibraryLoadBalancingCalledEvent -=  new Action<string, DateTime, EnableOrDisableLoadBalancingStatus>(SyncLoadBalanceService_SetLibraryLoadBalancingCalledEvent);
            }
            catch (Exception e)
            {
                // A failure here leaves the remaining handlers attached, and the exception is only
                // logged.
                ConsoleWriter.WriteLine(e);
            }
        }

        #region Event Handlers

        /// <summary>
        /// Records a call that enables or disables library load balancing. It uses the current UTC
        /// time rather than the time argument it is given.
        /// </summary>
        private void SyncLoadBalanceService_SetLibraryLoadBalancingCalledEvent(string clientName, DateTime time, EnableOrDisableLoadBalancingStatus status)
        {
            // This early exit is shared by every handler: with no subscriber, nothing is recorded.
            // Events raised before anyone subscribes are dropped rather than buffered for later.
            var diagnosticsEvent = DiagnosticsDetailsCreatedEvent;
            if (diagnosticsEvent == null)
            {
                return;
            }

            var detail = new DiagnosticsDetail();
            detail.ItemType = VisualizedItemType.EnableOrDisableLoadBalancing;
            // Only the Disabled and Enabled statuses map to subtypes of the same name. Any other
            // status value is recorded with the Attempt subtype, and its exact name is kept in the
            // Status text value.
            if ((status == EnableOrDisableLoadBalancingStatus.Disabled)
                || (status == EnableOrDisableLoadBalancingStatus.Enabled))
            {
                detail.ItemSubType = ((status == EnableOrDisableLoadBalancingStatus.Disabled) ? VisualizedItemSubType.Disabled : VisualizedItemSubType.Enabled);
            }
            else
            {
                detail.ItemSubType = VisualizedItemSubType.Attempt;
            }
            detail.TimeStamp = DateTime.UtcNow;
            detail.TextValues.Add("SyncLoadBalanceService_SetLibraryLoadBalancingCalledEvent_ClientName", clientName);
            detail.TextValues.Add("SyncLoadBalanceService_SetLibraryLoadBalancingCalledEvent_Status", status.ToString());

            bool lockAcquired = false;
            try
            {
                Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);
                _diagnosticsDetails.Add(detail);
            }
            finally
            {
                if (lockAcquired)
                {
                    Monitor.Exit(_diagnosticsDetailsSyncLock);
                }
            }
        }

        /// <summary>
        /// Records a remote sync abort for the given server. The event passes no time, so the
        /// detail is stamped with the current UTC time.
        /// </summary>
        private void DrareZa_SyncAbortCalledEvent(string serverName)
        {
            var diagnosticsEvent = DiagnosticsDetailsCreatedEvent;
            if (diagnosticsEvent == null)
            {
                return;
            }

            // A new detail is built for every call, so the fixed keys in TextValues can never
            // collide on Add.
            var detail = new DiagnosticsDetail();
            detail.ItemType = VisualizedItemType.RemoteSync;
            detail.ItemSubType = VisualizedItemSubType.SyncAborted;
            detail.TimeStamp = DateTime.UtcNow;
            detail.TextValue = "Remote Sync Aborted";
            detail.TextValues.Add("DrareZa_ServerName", serverName);

            bool lockAcquired = false;
            try
            {
                Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);
                _diagnosticsDetails.Add(detail);
            }
            finally
            {
                if (lockAcquired)
                {
                    Monitor.Exit(_diagnosticsDetailsSyncLock);
                }
            }
        }

        /// <summary>
        /// Records the end of a remote sync using the time passed in by the event, not the time at
        /// which this handler runs.
        /// </summary>
        private void DrareZa_SyncFinishedEvent(string serverName, DateTime time)
        {
            var diagnosticsEvent = DiagnosticsDetailsCreatedEvent;
            if (diagnosticsEvent == null)
            {
                return;
            }

            var detail = new DiagnosticsDetail();
            detail.ItemType = VisualizedItemType.RemoteSync;
            detail.ItemSubType = VisualizedItemSubType.SyncFinished;
            detail.TimeStamp = time;
            detail.TextValue = "Remote Sync Finished";
            detail.TextValues.Add("DrareZa_ServerName", serverName);
            
            bool lockAcquired = false;
            try
            {
                Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);
                _diagnosticsDetails.Add(detail);
            }
            finally
            {
                if (lockAcquired)
                {
                    Monitor.Exit(_diagnosticsDetailsSyncLock);
                }
            }
        }

        /// <summary>
        /// Records the change-detection phase of a remote sync. No subtype is set, so only the text
        /// value tells this detail apart from other RemoteSync entries.
        /// </summary>
        private void DrareZa_DetectingChangesEvent(string serverName, DateTime time)
        {
            var diagnosticsEvent = DiagnosticsDetailsCreatedEvent;
            if (diagnosticsEvent == null)
            {
                return;
            }

            var detail = new DiagnosticsDetail();
            detail.ItemType = VisualizedItemType.RemoteSync;
            detail.TimeStamp = time;
            detail.TextValue = "Detecting Changes";
            detail.TextValues.Add("DrareZa_ServerName", serverName);

            bool lockAcquired = false;
            try
            {
                Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);
                _diagnosticsDetails.Add(detail);
            }
            finally
            {
                if (lockAcquired)
                {
                    Monitor.Exit(_diagnosticsDetailsSyncLock);
                }
            }
        }
        
        /// <summary>
        /// Adapter for the Classic state argument type. It reduces the new state to its name and
        /// passes it to the shared builder.
        /// </summary>
        private void DrareZaClassicState_SyncOrchestratorStateChangedEvent(string serverName, SyncOrchestratorStateChangedEventArgs argument, DateTime time)
        {
            DrareZa_SyncOrchestratorStateChangedEvent(serverName, argument.NewState.ToString(), time);
        }

        /// <summary>
        /// Adapter for the Microsoft.Synchronization.Extended argument type, which has the same
        /// shape as the Classic one. It also passes on only the state name.
        /// </summary>
        private void DrareZaHashModeState_SyncOrchestratorStateChangedEvent(string serverName, Microsoft.Synchronization.Extended.SyncOrchestratorStateChangedEventArgs argument, DateTime time)
        {
            DrareZa_SyncOrchestratorStateChangedEvent(serverName, argument.NewState.ToString(), time);
        }

        /// <summary>
        /// Builds a RemoteSync detail for a sync state change. For example, a new state named Ready
        /// becomes the text "State: Ready", with the server name stored under DrareZa_ServerName.
        /// </summary>
        private void DrareZa_SyncOrchestratorStateChangedEvent(string serverName, string newState, DateTime time)
        {
            var diagnosticsEvent = DiagnosticsDetailsCreatedEvent;
            if (diagnosticsEvent == null)
            {
                return;
            }

            var detail = new DiagnosticsDetail();
            detail.ItemType = VisualizedItemType.RemoteSync;
            detail.TimeStamp = time;
            detail.TextValue = "State: " + newState;
            detail.TextValues.Add("DrareZa_ServerName", serverName);
            bool lockAcquired = false;
            try
            {
                Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);
                _diagnosticsDetails.Add(detail);
            }
            finally
            {
                if (lockAcquired)
                {
                    Monitor.Exit(_diagnosticsDetailsSyncLock);
                }
            }
        }

        /// <summary>
        /// Adapter for Classic staged progress. The stage and both work counts are converted to
        /// strings before they reach the shared builder.
        /// </summary>
        private void DrareZaClassicState_SyncStagedProgressEvent(string serverName, SyncStagedProgressEventArgs argument, DateTime time)
        {
            DrareZa_SyncStagedProgressEvent(serverName, argument.Stage.ToString(), argument.CompletedWork.ToString(), argument.TotalWork.ToString(), time);
        }

        /// <summary>
        /// Adapter for HashMode staged progress, using the Extended namespace's argument type. It
        /// reduces the arguments to the same four strings as the Classic adapter.
        /// </summary>
        private void DrareZaHashModeState_SyncStagedProgressEvent(string serverName, Microsoft.Synchronization.Extended.SyncStagedProgressEventArgs argument, DateTime time)
        {
            DrareZa_SyncStagedProgressEvent(serverName, argument.Stage.ToString(), argument.CompletedWork.ToString(), argument.TotalWork.ToString(), time);
        }

        /// <summary>
        /// Shared builder for staged progress. Both adapters end up here, so the resulting detail
        /// looks the same no matter which sync mode raised the event.
        /// </summary>
        private void DrareZa_SyncStagedProgressEvent(string serverName, string stage, string completedWork, string totalWork, DateTime time)
        {
            var diagnosticsEvent = DiagnosticsDetailsCreatedEvent;
            if (diagnosticsEvent == null)
            {
                return;
            }

            var detail = new DiagnosticsDetail();
            detail.ItemType = VisualizedItemType.RemoteSync;
            detail.TimeStamp = time;
            // For example, a stage named S with 3 of 10 units done produces "S, 3/10 work
            // completed".
            detail.TextValue = stage + ", " + completedWork + "/" + totalWork + " work completed";
            detail.TextValues.Add("DrareZa_ServerName", serverName);
            bool lockAcquired = false;
            try
            {
                Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);
                _diagnosticsDetails.Add(detail);
            }
            finally
            {
                if (lockAcquired)
                {
                    Monitor.Exit(_diagnosticsDetailsSyncLock);
                }
            }
        }

        /// <summary>
        /// Records the start of a remote sync using the time supplied by the event.
        /// </summary>
        private void DrareZa_SyncStartedEvent(string serverName, DateTime time)
        {
            var diagnosticsEvent = DiagnosticsDetailsCreatedEvent;
            if (diagnosticsEvent == null)
            {
                return;
            }

            var detail = new DiagnosticsDetail();
            detail.ItemType = VisualizedItemType.RemoteSync;
            detail.TimeStamp = time;
            detail.TextValue = "Remote Sync Started";
            detail.TextValues.Add("DrareZa_ServerName", serverName);
            
            bool lockAcquired = false;
            try
            {
                Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);
                _diagnosticsDetails.Add(detail);
            }
            finally
            {
                if (lockAcquired)
                {
                    Monitor.Exit(_diagnosticsDetailsSyncLock);
                }
            }
        }

        /// <summary>
        /// Each provider method call is recorded with the method name in TextValue and a
        /// start-or-end flag in BoolValue. One call therefore usually produces two details with the
        /// same text.
        /// </summary>
        private void PeerServerRemoteFileSyncProvider_FileSyncProviderEvent(string methodName, DateTime time, bool started)
        {
            var diagnosticsEvent = DiagnosticsDetailsCreatedEvent;
            if (diagnosticsEvent == null)
            {
                return;
            }

            var detail = new DiagnosticsDetail();
            // This peer-remote provider and the initiating-local provider below are both recorded
            // as RemoteSendSyncData. Their details can be told apart only by the method name they
            // carry.
            detail.ItemType = VisualizedItemType.RemoteSendSyncData;
            detail.TimeStamp = time;
            detail.BoolValue = started;
            detail.TextValue = methodName;

            bool lockAcquired = false;
            try
            {
                Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);
                _diagnosticsDetails.Add(detail);
            }
            finally
            {
                if (lockAcquired)
                {
                    Monitor.Exit(_diagnosticsDetailsSyncLock);
                }
            }
        }

        /// <summary>
        /// The initiating-local provider's events are recorded under the same item type as the
        /// peer-remote provider's.
        /// </summary>
        private void InitiatingServerLocalFileSyncProvider_FileSyncProviderEvent(string methodName, DateTime time, bool started)
        {
            var diagnosticsEvent = DiagnosticsDetailsCreatedEvent;
            if (diagnosticsEvent == null)
            {
                return;
            }

            var detail = new DiagnosticsDetail();
            detail.ItemType = VisualizedItemType.RemoteSendSyncData;
            detail.TimeStamp = time;
            detail.BoolValue = started;
            detail.TextValue = methodName;

            bool lockAcquired = false;
            try
            {
                Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);
                _diagnosticsDetails.Add(detail);
            }
            finally
            {
                if (lockAcquired)
                {
                    Monitor.Exit(_diagnosticsDetailsSyncLock);
                }
            }
        }

        /// <summary>
        /// Records method calls on the peer-local provider, with the same start/end flag pattern as
        /// the other provider handlers.
        /// </summary>
        private void PeerServerLocalFileSyncProvider_FileSyncProviderEvent(string methodName, DateTime time, bool started)
        {
            var diagnosticsEvent = DiagnosticsDetailsCreatedEvent;
            if (diagnosticsEvent == null)
            {
                return;
            }

            var detail = new DiagnosticsDetail();
            // Peer-local calls are recorded as GetListOfFilesMetaData, and the initiating-remote
            // handler below uses the matching Remote item type.
            detail.ItemType = VisualizedItemType.GetListOfFilesMetaData;
            detail.TimeStamp = time;
            detail.BoolValue = started;
            detail.TextValue = methodName;

            bool lockAcquired = false;
            try
            {
                Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);
                _diagnosticsDetails.Add(detail);
            }
            finally
            {
                if (lockAcquired)
                {
                    Monitor.Exit(_diagnosticsDetailsSyncLock);
                }
            }
        }

        /// <summary>
        /// Records method calls on the initiating-remote provider, again with the method name and
        /// the start/end flag.
        /// </summary>
        private void InitiatingServerRemoteFileSyncProvider_FileSyncProviderEvent(string methodName, DateTime time, bool started)
        {
            var diagnosticsEvent = DiagnosticsDetailsCreatedEvent;
            if (diagnosticsEvent == null)
            {
                return;
            }

            var detail = new DiagnosticsDetail();
            // Initiating-remote calls are recorded as RemoteGetListOfFilesMetaData.
            detail.ItemType = VisualizedItemType.RemoteGetListOfFilesMetaData;
            detail.TimeStamp = time;
            detail.BoolValue = started;
            detail.TextValue = methodName;

            bool lockAcquired = false;
            try
            {
                Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);
                _diagnosticsDetails.Add(detail);
            }
            finally
            {
                if (lockAcquired)
                {
                    Monitor.Exit(_diagnosticsDetailsSyncLock);
                }
            }
        }

        /// <summary>
        /// Records one step of the load-balance queue's work loop, together with a snapshot of the
        /// flags that can pause that work.
        /// </summary>
        private void LoadBalanceQueue_LoadBalancerQueueProgressEvent(LoadBalanceQueueEvent eventType, DateTime time, LoadBalancerWorkPauseFlags flags)
        {
            var diagnosticsEvent = DiagnosticsDetailsCreatedEvent;
            if (diagnosticsEvent == null)
            {
                return;
            }

            var detail = new DiagnosticsDetail();
            detail.TimeStamp = time;
            // The raw enum value is stored as a number, so a consumer can still identify the exact
            // event in cases where the switch sets no subtype.
            detail.NumericValue = (int)eventType;
            // Maps the queue event to an item type and subtype. Any event value not listed here
            // leaves both at their default values, and only NumericValue identifies it.
            switch (eventType)
            {
                case LoadBalanceQueueEvent.ConfigurationChangeCheck:
                    detail.ItemType = VisualizedItemType.LoadBalanceProgress;
                    detail.ItemSubType = VisualizedItemSubType.ConfigurationChangeCheck;
                    break;
                case LoadBalanceQueueEvent.ConfigurationChangeCheckUpdateCheckOnly:
                    detail.ItemType = VisualizedItemType.LoadBalanceProgress;
                    detail.ItemSubType = VisualizedItemSubType.UpdateCheckOnly;
                    break;
                case LoadBalanceQueueEvent.FileReadError:
                    detail.ItemType = VisualizedItemType.LoadBalanceProgress;
                    detail.ItemSubType = VisualizedItemSubType.FileReadError;
                    break;
                case LoadBalanceQueueEvent.CheckFileSystemStatus:
                    detail.ItemType = VisualizedItemType.LoadBalanceProgress;
                    detail.ItemSubType = VisualizedItemSubType.CheckFileSystemStatus;
                    break;
                // The file-system problem and DoWork exception cases are both recorded as
                // ErrorCondition with no subtype. NumericValue is what separates them.
                case LoadBalanceQueueEvent.OtherFileSystemProblem:
                    detail.ItemType = VisualizedItemType.ErrorCondition;
                    break;
                case LoadBalanceQueueEvent.AttemptRecoveryOnBadStateScenario:
                    detail.ItemType = VisualizedItemType.LoadBalanceProgress;
                    detail.ItemSubType = VisualizedItemSubType.AttemptRecoveryOnBadStateScenario;
                    break;
                case LoadBalanceQueueEvent.FileRecoveryCopy:
                    detail.ItemType = VisualizedItemType.LoadBalanceProgress;
                    detail.ItemSubType = VisualizedItemSubType.FileRecoveryCopy;
                    break;
                case LoadBalanceQueueEvent.LoadBalanceConfigError:
                    detail.ItemType = VisualizedItemType.LoadBalanceProgress;
                    detail.ItemSubType = VisualizedItemSubType.LoadBalanceConfigError;
                    break;
                case LoadBalanceQueueEvent.NoBadStateScenario:
                    detail.ItemType = VisualizedItemType.LoadBalanceProgress;
                    detail.ItemSubType = VisualizedItemSubType.NoBadStateScenario;
                    break;
                case LoadBalanceQueueEvent.DoWorkEnd:
                    detail.ItemType = VisualizedItemType.DoWorkEvent;
                    detail.ItemSubType = VisualizedItemSubType.End;
                    break;
                case LoadBalanceQueueEvent.DoWorkException:
                    detail.ItemType = VisualizedItemType.ErrorCondition;
                    break;
                case LoadBalanceQueueEvent.DoWorkStart:
                    detail.ItemType = VisualizedItemType.DoWorkEvent;
                    detail.ItemSubType = VisualizedItemSubType.DoWorkStart;
                    break;
                case LoadBalanceQueueEvent.GracePeriodCheck:
                    detail.ItemType = VisualizedItemType.LoadBalanceProgress;
                    detail.ItemSubType = VisualizedItemSubType.GracePeriodCheck;
                    break;
                case LoadBalanceQueueEvent.QueueNotEmpty:
                    detail.ItemType = VisualizedItemType.LoadBalanceProgress;
                    detail.ItemSubType = VisualizedItemSubType.QueueNotEmpty;
                    break;
                // A paused queue task gets its own item type instead of a LoadBalanceProgress
                // subtype.
                case LoadBalanceQueueEvent.QueueTaskPaused:
                    detail.ItemType = VisualizedItemType.QueueTaskPaused;
                    break;
            }
            // All seven pause flags are recorded as strings under fixed keys for every queue
            // event, whatever case the switch chose.
            detail.TextValues.Add("CurrentlySyncingForClient", flags.CurrentlySyncingForClient.ToString());
            detail.TextValues.Add("CurrentlySyncingWithServer", flags.CurrentlySyncingWithServer.ToString());
            detail.TextValues.Add("LoadBalancingStopped", flags.LoadBalancingStopped.ToString());
            detail.TextValues.Add("SyncOrchestratorSyncInProgress", flags.SyncOrchestratorSyncInProgress.ToString());
            detail.TextValues.Add("SyncsCurrentlyRunning", flags.SyncsCurrentlyRunning.ToString());
            detail.TextValues.Add("TooSoonSinceLastSync", flags.TooSoonSinceLastSync.ToString());
            detail.TextValues.Add("CurrentlySettingLoadBalancingOnOrOff", flags.CurrentlySettingLoadBalancingOnOrOff.ToString());

            bool lockAcquired = false;
            try
            {
                Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);
                _diagnosticsDetails.Add(detail);
            }
            finally
            {
                if (lockAcquired)
                {
                    Monitor.Exit(_diagnosticsDetailsSyncLock);
                }
            }
        }

        /// <summary>
        /// Records the end of a work pass, then appends the current queue contents as separate
        /// details that follow the end marker.
        /// </summary>
        private void LoadBalanceQueue_DoWorkEndEvent(DateTime time)
        {
            var diagnosticsEvent = DiagnosticsDetailsCreatedEvent;
            if (diagnosticsEvent == null)
            {
                return;
            }

            var detail = new DiagnosticsDetail();
            detail.ItemType = VisualizedItemType.DoWorkEnd;
            detail.TimeStamp = time;

            bool lockAcquired = false;
            try
            {
                Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);
                _diagnosticsDetails.Add(detail);
            }
            finally
            {
                if (lockAcquired)
                {
                    Monitor.Exit(_diagnosticsDetailsSyncLock);
                }
            }

            // A new initializer is created on each call, and the queue data is fetched after the
            // end marker has already been added.
            DiagnosticsStateInitializer initializer = new DiagnosticsStateInitializer();
            List<DiagnosticsDetail> queuedData = initializer.GetCurrentLoadBalanceQueueData();
            for (int i = 0; i < queuedData.Count; i++)
            {
                // The lock is taken again for each item. Details from other handlers can therefore
                // be added between the queued entries, so the snapshot is not guaranteed to sit in
                // the list as one contiguous block.
                lockAcquired = false;
                try
                {
                    Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);
                    _diagnosticsDetails.Add(queuedData[i]);
                }
                finally
                {
                    if (lockAcquired)
                    {
                        Monitor.Exit(_diagnosticsDetailsSyncLock);
                    }
                }
            }
        }

        /// <summary>
        /// Records the start of a work pass as a DoWorkStart detail, using the time supplied by the
        /// event.
        /// </summary>
        private void LoadBalanceQueue_DoWorkStartEvent(DateTime time)
        {
            var diagnosticsEvent = DiagnosticsDetailsCreatedEvent;
            if (diagnosticsEvent == null)
            {
                return;
            }

            var detail = new DiagnosticsDetail();
            detail.ItemType = VisualizedItemType.DoWorkStart;
            detail.TimeStamp = time;

            bool lockAcquired = false;
            try
            {
                Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);
                _diagnosticsDetails.Add(detail);
            }
            finally
            {
                if (lockAcquired)
                {
                    Monitor.Exit(_diagnosticsDetailsSyncLock);
                }
            }
        }

        /// <summary>
        /// Records a new size of the load-balance work queue. The count is kept in NumericValue
        /// with no text.
        /// </summary>
        private void LoadBalanceQueue_WorkQueueCountChangedEvent(int count, DateTime time)
        {
            var diagnosticsEvent = DiagnosticsDetailsCreatedEvent;
            if (diagnosticsEvent == null)
            {
                return;
            }

            var detail = new DiagnosticsDetail();
            detail.ItemType = VisualizedItemType.LoadBalanceQueue;
            detail.TimeStamp = time;
            // The count is copied exactly as given. For example, a queue that grows from 4 to 5
            // items produces a detail with NumericValue 5.
            detail.NumericValue = count;

            bool lockAcquired = false;
            try
            {
                Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);
                _diagnosticsDetails.Add(detail);
            }
            finally
            {
                if (lockAcquired)
                {
                    Monitor.Exit(_diagnosticsDetailsSyncLock);
                }
            }
        }

        /// <summary>
        /// Records a change in the number of waiting data items in the queue.
        /// </summary>
        private void LoadBalanceQueue_QueuedWaitingDataCountChangedEvent(int count, DateTime time)
        {
            var diagnosticsEvent = DiagnosticsDetailsCreatedEvent;
            if (diagnosticsEvent == null)
            {
                return;
            }

            var detail = new DiagnosticsDetail();
            // Waiting data is recorded under the PausedQueue item type, with its count in
            // NumericValue.
            detail.ItemType = VisualizedItemType.PausedQueue;
            detail.TimeStamp = time;
            detail.NumericValue = count;

            bool lockAcquired = false;
            try
            {
                Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);
                _diagnosticsDetails.Add(detail);
            }
            finally
            {
                if (lockAcquired)
                {
                    Monitor.Exit(_diagnosticsDetailsSyncLock);
                }
            }
        }

        /// <summary>
        /// Records a file change that the load-balance watcher has handled, with the file name and
        /// the kind of change.
        /// </summary>
        private void LBFileWatcherEventHandler_FileWatcherEventHandledEvent(FileSystemEventArgs e, DateTime time)
        {
            var diagnosticsEvent = DiagnosticsDetailsCreatedEvent;
            if (diagnosticsEvent == null)
            {
                return;
            }

            var detail = new DiagnosticsDetail();
            detail.ItemType = VisualizedItemType.FileWatcher;
            detail.TimeStamp = time;
            // Path.GetFileName removes any directory part from e.Name. The result is then
            // formatted by StringDisplayHelper.GetDisplayString with 35 as its second argument.
            detail.TextValues.Add("LBFileWatcherEventHandler_FileWatcherEventHandledEvent_FileName", StringDisplayHelper.GetDisplayString(Path.GetFileName(e.Name), 35));
            detail.TextValues.Add("LBFileWatcherEventHandler_FileWatcherEventHandledEvent_ChangeType", e.ChangeType.ToString());

            bool lockAcquired = false;
            try
            {
                Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);
                _diagnosticsDetails.Add(detail);
            }
            finally
            {
                if (lockAcquired)
                {
                    Monitor.Exit(_diagnosticsDetailsSyncLock);
                }
            }
        }

        /// <summary>
        /// Records the start of a load-balance sync with a server, along with one entry for each
        /// queued file included in that sync.
        /// </summary>
        private void LoadBalancerQueueWorkHandler_LoadBalancerSyncStartedEvent(string serverName, List<LoadBalanceQueuedFile> syncedItems, DateTime time)
        {
            var diagnosticsEvent = DiagnosticsDetailsCreatedEvent;
            if (diagnosticsEvent == null)
            {
                return;
            }

            var detail = new DiagnosticsDetail();
            detail.ItemType = VisualizedItemType.LoadBalanceSync;
            detail.TimeStamp = time;
            detail.TextValues.Add("LoadBalancerQueueWorkHandler_LoadBalancerSyncStartedEvent_ServerName", serverName);

            // Builds one small dictionary per file. For example, three queued files produce a list
            // of three dictionaries, while an empty syncedItems list still produces an empty list
            // under the same key.
            List<Dictionary<string, string>> syncedFilesInfoList = new List<Dictionary<string, string>>();
            for (int i = 0; i < syncedItems.Count; i++)
            {
                Dictionary<string, string> fileInfo = new Dictionary<string, string>();
                // The per-file keys reuse the file-watcher handler's key names and the same 35
                // display argument, so a consumer can read both kinds of entry the same way.
                fileInfo.Add("LBFileWatcherEventHandler_FileWatcherEventHandledEvent_FileName", StringDisplayHelper.GetDisplayString(Path.GetFileName(syncedItems[i].FileSystemEventArgsName), 35));
                fileInfo.Add("LBFileWatcherEventHandler_FileWatcherEventHandledEvent_ChangeType", syncedItems[i].FileWatcherChangeType.ToString());
                syncedFilesInfoList.Add(fileInfo);
            }
            // The file list goes into ExtendedValues rather than TextValues, because it is a list
            // of dictionaries and not a single string.
            detail.ExtendedValues.Add("LoadBalancerQueueWorkHandler_LoadBalancerSyncStartedEvent_SyncedItems", syncedFilesInfoList);

            bool lockAcquired = false;
            try
            {
                Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);
                _diagnosticsDetails.Add(detail);
            }
            finally
            {
                if (lockAcquired)
                {
                    Monitor.Exit(_diagnosticsDetailsSyncLock);
                }
            }
        }

        /// <summary>
        /// Records the completion of a load-balance sync with the named server, using the time
        /// supplied by the event.
        /// </summary>
        private void LoadBalancerQueueWorkHandler_LoadBalancerSyncCompletedEvent(string serverName, DateTime time)
        {
            var diagnosticsEvent = DiagnosticsDetailsCreatedEvent;
            if (diagnosticsEvent == null)
            {
                return;
            }

            var detail = new DiagnosticsDetail();
            detail.ItemType = VisualizedItemType.LoadBalanceSyncComplete;
            detail.TimeStamp = time;
            // This key differs from the one used by the started handler, so a consumer must read
            // each event's server name under its own key.
            detail.TextValues.Add("LoadBalancerQueueWorkHandler_LoadBalancerSyncCompletedEvent_ServerName", serverName);

            bool lockAcquired = false;
            try
            {
                Monitor.Enter(_diagnosticsDetailsSyncLock, ref lockAcquired);
                _diagnosticsDetails.Add(detail);
            }
            finally
            {
                if (lockAcquired)
                {
                    Monitor.Exit(_diagnosticsDetailsSyncLock);
                }
            }
        }
        #endregion
    }
}
