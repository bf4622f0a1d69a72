/*
 * Passes sync events to every loaded eSync notification strategy in turn. The events are the
 * start, completion or failure of a peer's eSync run, database sync or folder sync, plus the
 * progress of this server's file sync. Each public entry point wraps its arguments in a lambda and
 * hands it to ForEachStrategy, which walks the static strategy list that the StrategyList getter
 * loads lazily. The two progress entry points take event arguments from two sync libraries. They
 * flatten those arguments into nullable numbers so that one private method can build the shared
 * FileSyncProgress.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.CoreService;
using Jallavik.Cms.Extensibility;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.SyncServices
{
    /// <summary>
    /// Runs this server's eSync notification strategies (the "ESyncNotification" strategies of the
    /// object factory) for what the initiating server of a sync reports to it, and for the
    /// progress of the file sync this server takes part in. A strategy that throws is logged and
    /// the others still run.
    /// </summary>
    internal static class ESyncNotificationStrategyPeerHandler
    {
        /// <summary>
        /// Starts empty, so the first read of StrategyList asks the object factory for the
        /// strategies.
        /// </summary>
        private static List<ESyncNotificationStrategy> _strategyList = new List<ESyncNotificationStrategy>();

        /// <summary>Loaded again while it is empty, so strategies registered later are found.</summary>
        internal static List<ESyncNotificationStrategy> StrategyList
        {
            get
            {
                // The null test covers a factory that returns null. The count test means every
                // read keeps asking the factory until it returns at least one strategy.
                if (_strategyList == null || _strategyList.Count == 0)
                {
                    try
                    {
                        // If the call throws, the field keeps its earlier value, so the next read
                        // tries again.
                        _strategyList = Cms.ObjectFactory.GetStrategyList<ESyncNotificationStrategy>("ESyncNotification");
                    }
                    catch (Exception ex)
                    {
                        // Load failures are only logged, so the calling notification still runs,
                        // with whatever list the field holds.
                        ConsoleWriter.WriteLine(ex);
                    }
                }
                // The fallback means ForEachStrategy never enumerates null.
                return _strategyList ?? new List<ESyncNotificationStrategy>();
            }
        }

        /// <summary>
        /// Runs the action once for each strategy, in list order, and catches failures one strategy
        /// at a time.
        /// </summary>
        private static void ForEachStrategy(Action<ESyncNotificationStrategy> action)
        {
            foreach (ESyncNotificationStrategy strategy in StrategyList)
            {
                try
                {
                    action(strategy);
                }
                catch (Exception ex)
                {
                    // The log entry names the failing strategy's concrete type under the combined
                    // ESync and Error categories, and the exception follows it.
                    ConsoleWriter.WriteLine(WriterCategories.Join(WriterCategories.ESync, WriterCategories.Error),
                        string.Format("Error executing strategy '{0}'.", strategy.GetType().FullName));
                    ConsoleWriter.WriteLine(ex);
                }
            }
        }

        internal static void OnAfterESyncRunStartFromPeer(PeerServerDetails peer, SyncSpecificDetails details, SyncProfile profile)
        {
            // The arguments reach each strategy unchanged; this method and the other peer event
            // methods below add no logic of their own.
            ForEachStrategy(s => s.OnAfterESyncRunStartFromPeer(peer, details, profile));
        }

        internal static void OnAfterESyncRunCompleteFromPeer(PeerServerDetails peer, SyncSpecificDetails details, SyncProfile profile)
        {
            ForEachStrategy(s => s.OnAfterESyncRunCompleteFromPeer(peer, details, profile));
        }

        internal static void OnAfterESyncRunErrorFromPeer(Exception peerException, PeerServerDetails peer, SyncSpecificDetails details, SyncProfile profile)
        {
            // The peer's exception is only handed to the strategies as data; nothing here throws
            // it.
            ForEachStrategy(s => s.OnAfterESyncRunErrorFromPeer(peerException, peer, details, profile));
        }

        internal static void OnAfterDatabaseSyncRunStartFromPeer(PeerServerDetails peer, SyncProfile profile)
        {
            ForEachStrategy(s => s.OnAfterDatabaseSyncRunStartFromPeer(peer, profile));
        }

        internal static void OnAfterDatabaseSyncRunCompleteFromPeer(PeerServerDetails peer, SyncProfile profile)
        {
            ForEachStrategy(s => s.OnAfterDatabaseSyncRunCompleteFromPeer(peer, profile));
        }

        internal static void OnAfterDatabaseSyncRunErrorFromPeer(Exception peerException, PeerServerDetails peer, SyncProfile profile)
        {
            ForEachStrategy(s => s.OnAfterDatabaseSyncRunErrorFromPeer(peerException, peer, profile));
        }

        internal static void OnAfterFolderSyncRunStartFromPeer(PeerServerDetails peer, FolderSyncProfile folderProfile, SyncProfile profile)
        {
            ForEachStrategy(s => s.OnAfterFolderSyncRunStartFromPeer(peer, folderProfile, profile));
        }

        internal static void OnAfterFolderSyncRunCompleteFromPeer(PeerServerDetails peer, FolderSyncProfile folderProfile, SyncProfile profile)
        {
            ForEachStrategy(s => s.OnAfterFolderSyncRunCompleteFromPeer(peer, folderProfile, profile));
        }

        internal static void OnAfterFolderSyncRunErrorFromPeer(Exception peerException, PeerServerDetails peer, FolderSyncProfile folderProfile, SyncProfile profile)
        {
            ForEachStrategy(s => s.OnAfterFolderSyncRunErrorFromPeer(peerException, peer, folderProfile, profile));
        }

        internal static void OnPeerFileSyncProgressClassic(Microsoft.Synchronization.SyncStagedProgressEventArgs progressArgs, Microsoft.Synchronization.SyncOrchestratorStateChangedEventArgs stateArgs, BasicSyncProfile profile)
        {
            // Each null check lets a missing args object become null fields instead of throwing.
            // For example, a null stateArgs with non-null progressArgs yields null states but
            // still carries the work counts.
            OnPeerFileSyncProgress(
                progressArgs == null ? (long?)null : progressArgs.CompletedWork, progressArgs == null ? (int?)null : (int)progressArgs.ReportingProvider,
                progressArgs == null ? (int?)null : (int)progressArgs.Stage, progressArgs == null ? (long?)null : progressArgs.TotalWork,
                stateArgs == null ? (int?)null : (int)stateArgs.OldState, stateArgs == null ? (int?)null : (int)stateArgs.NewState, profile);
        }

        internal static void OnPeerFileSyncProgressHashMode(Microsoft.Synchronization.Extended.SyncStagedProgressEventArgs progressArgs, Microsoft.Synchronization.Extended.SyncOrchestratorStateChangedEventArgs stateArgs, BasicSyncProfile profile)
        {
            // Same flattening for the Extended namespace's types, which are separate types with
            // the same member names; casting their enums to int lets both reach one method.
            OnPeerFileSyncProgress(
                progressArgs == null ? (long?)null : progressArgs.CompletedWork, progressArgs == null ? (int?)null : (int)progressArgs.ReportingProvider,
                progressArgs == null ? (int?)null : (int)progressArgs.Stage, progressArgs == null ? (long?)null : progressArgs.TotalWork,
                stateArgs == null ? (int?)null : (int)stateArgs.OldState, stateArgs == null ? (int?)null : (int)stateArgs.NewState, profile);
        }

        /// <summary>Each strategy gets its own progress object, so one that changes it cannot affect the next.</summary>
        private static void OnPeerFileSyncProgress(long? completedWork, int? reportingProvider, int? stage, long? totalWork, int? oldState, int? newState, BasicSyncProfile profile)
        {
            // With no profile, no strategy is called.
            if (profile == null)
            {
                return;
            }
            // The ints are cast back to FileSyncProvider, FileSyncSessionProgress and SyncState by
            // number alone, so each value lands on the member with the same numeric value.
            // ToSyncProfileInstance runs inside the lambda, once per strategy.
            ForEachStrategy(s => s.OnPeerFileSyncProgress(new FileSyncProgress
            {
                CompletedWork = completedWork,
                ReportingProvider = reportingProvider.HasValue ? (FileSyncProvider?)reportingProvider.Value : null,
                Stage = stage.HasValue ? (FileSyncSessionProgress?)stage.Value : null,
                TotalWork = totalWork,
                PreviousState = oldState.HasValue ? (SyncState?)oldState.Value : null,
                CurrentState = newState.HasValue ? (SyncState?)newState.Value : null
            }, profile.ToSyncProfileInstance()));
        }
    }
}
