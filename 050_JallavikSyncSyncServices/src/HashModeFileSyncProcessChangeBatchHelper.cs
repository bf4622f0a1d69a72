/*
 * Static helpers for a hash-mode change-batch sync between a local and a remote provider driven by
 * a SyncOrchestrator. Provider events are wired to the service's HashModeEventHandler according to
 * the SyncEnumeration.ProviderLoggingEvent flags. The removal path unhooks the same set plus the
 * orchestrator and conflict handlers, so the flags must read the same at both times for every
 * handler to come off. On failure the exception is recorded in the return data and logged, and the
 * orchestrator is cancelled while still pending or running. After the last batch, disposal waits
 * for timestamp fixing, fixes timestamps, then disposes the cached file data retrievers.
 */
using System;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Framework;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using Microsoft.Synchronization.Extended;
using Microsoft.Synchronization.Files;
using Microsoft.Synchronization.Files.Extended;

namespace Jallavik.Sync.SyncServices
{
    /// <summary>
    /// Utility functions for the InternalProcessChangeBatch() call.  Should all be static functions
    /// </summary>
    internal static class HashModeFileSyncProcessChangeBatchHelper
    {
        /// <summary>
        /// Stores ex in sessionReturnData.InternalException before logging, so sessionReturnData
        /// must not be null. Cancel is called only in the NotStarted, Executing and Preparing
        /// states; in any other state, or with no orchestrator, the exception is only recorded and
        /// logged.
        /// </summary>
        internal static void HandleInternalProcessChangeBatchException(Exception ex, HashModeProcessChangeBatchReturnData sessionReturnData, HashModePeerServerLocalFileSyncProvider provider, HashModePeerServerRemoteFileSyncProvider remoteProvider, SyncOrchestrator syncAgent, BasicSyncProfile syncParams, DrareZa service)
        {
            ConsoleWriter.WriteLine(ex, sessionReturnData, provider, remoteProvider, syncAgent, syncParams, service);
            
            sessionReturnData.InternalException = ex;
            ExceptionPolicy.HandleException(ex, "Log Policy");

            if (syncAgent != null)
            {
                if (syncAgent.State == SyncOrchestratorState.NotStarted ||
                    syncAgent.State == SyncOrchestratorState.Executing ||
                    syncAgent.State == SyncOrchestratorState.Preparing)
                {
                    syncAgent.Cancel();
                }
            }
        }

        /// <summary>
        /// Does the final cleanup unless a sync is still active. In that case it returns at once
        /// and nothing is disposed on this call.
        /// </summary>
        internal static void DisposeObjectsAfterLastInternalProcessChangeBatchCall(HashModeProcessChangeBatchData procChangeBatchData, SyncOrchestrator syncAgent, HashModePeerServerLocalFileSyncProvider provider, HashModePeerServerRemoteFileSyncProvider remoteProvider, BasicSyncProfile syncParams, DrareZa service)
        {
            DebugWriter.MarkMethodEntry("filesync", 1);
                
            bool SkipDisposal = false;
            try
            {
                //Exclude the disposal while the sync is still in progress.
                while (ServiceSyncStatus.SyncOrchestratorSyncInProgress || ServiceSyncStatus.CurrentlySyncingForClient)
                {
                    DebugWriter.WriteLine("remfilesync", "Skipping Disposal as the sync is still in progress.");
                    SkipDisposal = true;
                    return;
                }

                //File timestamp fixer can take a long time, so wait for it before disposing the memory
                while (FileTimestampFixer.HasPendingWorkOrIsCurrentlyWorking())
                {
                    System.Threading.Thread.Sleep(500);
                }

                // Dispose all remaining objects at the end of the sync.
                // File timestamp fixing needs to fix up all files, not just those updated with the last sync.
                SharedFileSyncProcessChangeBatchHelper.FixFilesWithInvalidTimeStamp(service);
                // Each cached retriever is disposed and then the cache is cleared, so no disposed
                // retriever stays reachable through the cache; procChangeBatchData and its
                // ChangeDataRetriever must not be null.
                HashModeCachedChangeDataRetriever cachedChangeDataRetriever = procChangeBatchData.ChangeDataRetriever;
                foreach (HashModeFileDataRetriever fdr in cachedChangeDataRetriever.CacheData.Values)
                {
                    fdr.Dispose();
                }
                cachedChangeDataRetriever.CacheData.Clear();
            }
            finally
            {
            }
        }

        /// <summary>
        /// Each handler is attached only when its flag is set, so with every flag off no provider
        /// event is hooked. C# events accept duplicates, so calling this twice makes each handler
        /// run twice per event.
        /// </summary>
        internal static void CreateProviderEventHandlers(HashModePeerServerLocalFileSyncProvider provider, DrareZa service)
        {
            if (SyncEnumeration.ProviderLoggingEvent.Applied)
            {
                provider.Provider.AppliedChange += service.HashModeEventHandler.OnAppliedChange;
            }
            if (SyncEnumeration.ProviderLoggingEvent.Applying)
            {
                provider.Provider.ApplyingChange += service.HashModeEventHandler.OnApplyingChange;
            }
            if (SyncEnumeration.ProviderLoggingEvent.Detected)
            {
                provider.Provider.DetectedChanges += service.HashModeEventHandler.OnDetectedChanges;
            }
            if (SyncEnumeration.ProviderLoggingEvent.Detecting)
            {
                provider.Provider.DetectingChanges += service.HashModeEventHandler.OnDetectingChanges;
            }
            if (SyncEnumeration.ProviderLoggingEvent.Skipped)
            {
                provider.Provider.SkippedChange += service.HashModeEventHandler.OnSkippedChange;
            }
        }

        /// <summary>
        /// Every step is null-guarded, so this can run after a partial setup. Removing a handler
        /// that is not attached does nothing, so unhooking the orchestrator and conflict handlers
        /// is harmless when they were never added.
        /// </summary>
        internal static void RemoveEventHandlersAfterInternalProcessChangeBatch(SyncOrchestrator syncAgent, HashModePeerServerLocalFileSyncProvider provider, HashModePeerServerRemoteFileSyncProvider remoteProvider, BasicSyncProfile syncParams, DrareZa service)
        {			
            //remove sync event handlers
            if (syncAgent != null)
            {
                syncAgent.SessionProgress -= service.HashModeEventHandler.SyncAgent_SessionProgress;
                syncAgent.StateChanged -= service.HashModeEventHandler.SyncAgent_StateChanged;
            }

            //remove provider event handlers
            if (provider != null && provider.DestinationCallbacks != null)
            {
                provider.DestinationCallbacks.ItemConflicting -= service.HashModeEventHandler.OnItemConflicting;
            }
            if (remoteProvider != null && remoteProvider.DestinationCallbacks != null)
            {
                remoteProvider.DestinationCallbacks.ItemConflicting -= service.HashModeEventHandler.OnItemConflicting;
            }

            RemoveProviderEventHandlers(provider, service);

            // In preview mode ApplyingChange is removed once more regardless of the Applying flag;
            // if Applying was also set this takes off a second subscription, and if none remains
            // the removal does nothing.
            if (syncParams != null && syncParams.PreviewMode && provider != null && provider.Provider != null)
            {
                provider.Provider.ApplyingChange -= service.HashModeEventHandler.OnApplyingChange;
            }
        }

        /// <summary>
        /// Mirrors CreateProviderEventHandlers flag for flag, but also tolerates a null provider or
        /// Provider.
        /// </summary>
        private static void RemoveProviderEventHandlers(HashModePeerServerLocalFileSyncProvider provider, DrareZa service)
        {
            //remove provider event handlers    
            if (provider != null && provider.Provider != null)
            {
                if (SyncEnumeration.ProviderLoggingEvent.Applied)
                {
                    provider.Provider.AppliedChange -= service.HashModeEventHandler.OnAppliedChange;
                }
                if (SyncEnumeration.ProviderLoggingEvent.Applying)
                {
                    provider.Provider.ApplyingChange -= service.HashModeEventHandler.OnApplyingChange;
                }
                if (SyncEnumeration.ProviderLoggingEvent.Detected)
                {
                    provider.Provider.DetectedChanges -= service.HashModeEventHandler.OnDetectedChanges;
                }
                if (SyncEnumeration.ProviderLoggingEvent.Detecting)
                {
                    provider.Provider.DetectingChanges -= service.HashModeEventHandler.OnDetectingChanges;
                }
                if (SyncEnumeration.ProviderLoggingEvent.Skipped)
                {
                    provider.Provider.SkippedChange -= service.HashModeEventHandler.OnSkippedChange;
                }
            }
        }
    }
}
