/*
 * Helpers that bracket one classic process-change-batch pass of a file sync session. They attach
 * logging handlers to the local provider before a pass, and afterwards detach the orchestrator,
 * conflict and provider handlers. On failure they record and log the exception and cancel a
 * session that is still running. Once no sync is active they release the cached file data
 * retrievers. Every handler lives on service.ClassicEventHandler, so the same service must be
 * given when attaching and detaching. Unsubscribing builds new delegates, which match the attached
 * ones by target and method. Attach and detach both read the SyncEnumeration.ProviderLoggingEvent
 * flags, so a flag changed between the two calls leaves its handler subscribed.
 */
using Jallavik.ASM.AssetConfig;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Framework;
using Jallavik.Sync.Framework;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using Microsoft.Synchronization;
using Microsoft.Synchronization.Files;
using System;
using System.Threading;

namespace Jallavik.Sync.SyncServices
{
    internal static class ClassicFileSyncProcessChangeBatchHelper
    {
        /// <summary>
        /// Stores the exception on sessionReturnData, which must not be null, and logs it through
        /// the "Log Policy" exception policy. It then cancels the orchestrator only when its state
        /// is SessionStarted, SessionInProgress or SessionPausing. With a null syncAgent or any
        /// other state, nothing is cancelled.
        /// </summary>
        internal static void HandleInternalProcessChangeBatchException(Exception ex, ClassicProcessChangeBatchReturnData sessionReturnData, ClassicPeerServerLocalFileSyncProvider provider, 
            ClassicPeerServerRemoteFileSyncProvider remoteProvider, SyncOrchestrator syncAgent, BasicSyncProfile syncParams, DrareZa service)
        {
            ConsoleWriter.WriteLine(ex, sessionReturnData, provider, remoteProvider, syncAgent, syncParams, service);
            // Set before the logging and cancel steps, so the exception stays on the return data
            // even if one of those calls throws.
            sessionReturnData.InternalException = ex;

            ExceptionPolicy.HandleException(ex, "Log Policy");
            if (syncAgent != null)
            {
                if (syncAgent.State == SyncOrchestratorState.SessionStarted ||
                   syncAgent.State == SyncOrchestratorState.SessionInProgress ||
                  syncAgent.State == SyncOrchestratorState.SessionPausing)
                {
                    syncAgent.Cancel();
                }
            }
        }

        /// <summary>
        /// Returns at once while ServiceSyncStatus reports an orchestrator sync or a client sync in
        /// progress, so retrievers that a running session may still read are left alone. Otherwise
        /// it blocks until FileTimestampFixer is idle and runs the invalid-timestamp fix through
        /// the service. Then it disposes every cached ClassicFileDataRetriever from
        /// procChangeBatchData's ChangeDataRetriever and empties the cache.
        /// </summary>
        internal static void DisposeObjectsAfterLastInternalProcessChangeBatchCall(ClassicProcessChangeBatchData procChangeBatchData, SyncOrchestrator syncAgent, ClassicPeerServerLocalFileSyncProvider provider,
            ClassicPeerServerRemoteFileSyncProvider remoteProvider, BasicSyncProfile syncParams, DrareZa service)
        {
            DebugWriter.MarkMethodEntry(WriterCategories.FILESYNC, 1, false, 42);
            bool skipDispose = false;
            try
            {
                // The body returns on its first pass, so this works as a single check: an active
                // sync means this call disposes nothing.
                while (ServiceSyncStatus.SyncOrchestratorSyncInProgress || ServiceSyncStatus.CurrentlySyncingForClient)
                {
                    DebugWriter.WriteLine(WriterCategories.REMFILESYNC, "Skipping Disposal as the sync is still in progress.", 1, 50);
                    skipDispose = true;
                    return;
                }

                // Polls every 500 ms with no time limit, so the calling thread stays here for as
                // long as the fixer reports pending or running work.
                while (FileTimestampFixer.HasPendingWorkOrIsCurrentlyWorking())
                {
                    Thread.Sleep(500);
                }

                // Runs only after the fixer is idle, so this fix-up pass does not overlap its
                // work.
                SharedFileSyncProcessChangeBatchHelper.FixFilesWithInvalidTimeStamp(service);

                // Dispose object 
                ClassicCachedChangeDataRetriever cachDataRtrvr = procChangeBatchData.ChangeDataRetriever;
                // The cache is cleared only after this loop ends, because most .NET collections
                // throw when changed while being enumerated.
                foreach (ClassicFileDataRetriever retriever in cachDataRtrvr.CacheData.Values)
                {
                    retriever.Dispose();
                }
                // Dropping the disposed retrievers means a later call finds an empty cache and
                // does not dispose them a second time.
                cachDataRtrvr.CacheData.Clear();
            }
            finally
            {
            }
        }

        /// <summary>
        /// Subscribes the service's classic handlers to the inner provider's events, one for each
        /// ProviderLoggingEvent flag that is set; with every flag off nothing is attached. Both
        /// provider and provider.Provider are dereferenced without a check. Calling this twice
        /// subscribes each handler twice, and one later removal takes off only one copy.
        /// </summary>
        internal static void CreateProviderEventHandlers(ClassicPeerServerLocalFileSyncProvider provider, DrareZa service)
        {
            if (SyncEnumeration.ProviderLoggingEvent.Applied)
            {
                provider.Provider.AppliedChange += new EventHandler<AppliedChangeEventArgs>(service.ClassicEventHandler.OnAppliedChange);
            }
            if (SyncEnumeration.ProviderLoggingEvent.Applying)
            {
                provider.Provider.ApplyingChange += new EventHandler<ApplyingChangeEventArgs>(service.ClassicEventHandler.OnApplyingChange);
            }
            if (SyncEnumeration.ProviderLoggingEvent.Detected)
            {
                provider.Provider.DetectedChanges += new EventHandler<DetectedChangesEventArgs>(service.ClassicEventHandler.OnDetectedChanges);
            }
            if (SyncEnumeration.ProviderLoggingEvent.Detecting)
            {
                provider.Provider.DetectingChanges += new EventHandler<Microsoft.Synchronization.Files.DetectingChangesEventArgs>(service.ClassicEventHandler.OnDetectingChanges);
            }
            if (SyncEnumeration.ProviderLoggingEvent.Skipped)
            {
                provider.Provider.SkippedChange += new EventHandler<Microsoft.Synchronization.Files.SkippedChangeEventArgs>(service.ClassicEventHandler.OnSkippedChange);
            }
        }

        /// <summary>
        /// Detaches everything a pass may have attached: the orchestrator progress and state
        /// handlers, ItemConflicting on both providers' destination callbacks, the flag-controlled
        /// provider handlers, and the preview-mode ApplyingChange handler. Each step checks its own
        /// target for null, so partly built objects are tolerated. Removing a handler that is not
        /// attached has no effect.
        /// </summary>
        internal static void RemoveEventHandlersAfterInternalProcessChangeBatch(SyncOrchestrator syncAgent, ClassicPeerServerLocalFileSyncProvider provider, ClassicPeerServerRemoteFileSyncProvider remoteProvider, BasicSyncProfile syncParams, DrareZa service)
        {
            if (syncAgent != null)
            {
                syncAgent.SessionProgress -= new EventHandler<SyncStagedProgressEventArgs>(service.ClassicEventHandler.SyncAgent_SessionProgress);
                syncAgent.StateChanged -= new EventHandler<SyncOrchestratorStateChangedEventArgs>(service.ClassicEventHandler.SyncAgent_StateChanged);
            }

            if (provider != null && provider.DestinationCallbacks != null)
            {
                provider.DestinationCallbacks.ItemConflicting -= new EventHandler<ItemConflictingEventArgs>(service.ClassicEventHandler.OnItemConflicting);
            }
            if (remoteProvider != null && remoteProvider.DestinationCallbacks != null)
            {
                remoteProvider.DestinationCallbacks.ItemConflicting -= new EventHandler<ItemConflictingEventArgs>(service.ClassicEventHandler.OnItemConflicting);
            }

            RemoveProviderEventHandlers(provider, service);

            // An extra ApplyingChange removal in preview mode. When the Applying flag is also on,
            // this takes off one more copy of the same handler; when no copy is left it does
            // nothing.
            if (syncParams != null && syncParams.PreviewMode && provider != null && provider.Provider != null)
            {
                provider.Provider.ApplyingChange -= new EventHandler<ApplyingChangeEventArgs>(service.ClassicEventHandler.OnApplyingChange);
            }
        }

        /// <summary>
        /// Mirrors the flag checks of CreateProviderEventHandlers, but skips everything when the
        /// wrapper or its inner provider is null.
        /// </summary>
        static void RemoveProviderEventHandlers(
            ClassicPeerServerLocalFileSyncProvider provider, DrareZa service)
        {
            if (provider != null)
            {
                if (provider.Provider != null)
                {
                    if(SyncEnumeration.ProviderLoggingEvent.Applied)
                    {
                        provider.Provider.AppliedChange -= new EventHandler<AppliedChangeEventArgs>(service.ClassicEventHandler.OnAppliedChange);
                    }
                    if (SyncEnumeration.ProviderLoggingEvent.Applying)
                    {
                        provider.Provider.ApplyingChange -= new EventHandler<ApplyingChangeEventArgs>(service.ClassicEventHandler.OnApplyingChange);
                    }
                    if (SyncEnumeration.ProviderLoggingEvent.Detected)
                    {
                        provider.Provider.DetectedChanges -= new EventHandler<DetectedChangesEventArgs>(service.ClassicEventHandler.OnDetectedChanges);
                    }
                    if (SyncEnumeration.ProviderLoggingEvent.Detecting)
                    {
                        provider.Provider.DetectingChanges -= new EventHandler<Microsoft.Synchronization.Files.DetectingChangesEventArgs>(service.ClassicEventHandler.OnDetectingChanges);
                    }
                    if (SyncEnumeration.ProviderLoggingEvent.Skipped)
                    {
                        provider.Provider.SkippedChange -= new EventHandler<Microsoft.Synchronization.Files.SkippedChangeEventArgs>(service.ClassicEventHandler.OnSkippedChange);
                    }
                }
            }
        }
    }
}
