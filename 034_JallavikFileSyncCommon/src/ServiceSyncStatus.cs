/*
 * Tracks, for the whole process, which syncs are running and what the sync service is busy with,
 * so callers can avoid starting duplicate or overlapping work. There are two lists of running
 * identifiers. eSync entries are keyed by profile and type, and file-sync entries by local and
 * remote paths and server names. Each list has its own lock, and callers add an entry when work
 * starts and remove it when the work ends. Boolean status flags, including those in the nested
 * LoadBalanceQueue, raise ServiceSyncStatusModifiedEvent on every set. Composite checks combine
 * the lists, the flags and SyncStorage's work queue to decide whether deferable timed tasks or
 * site indexing must wait.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.WindowsServices.Common;

namespace Jallavik.FileSync.Common
{
    public static class ServiceSyncStatus
    {
        #region Inner Classes & Enums

        /// <summary>
        /// Tells subscribers which flag changed when ServiceSyncStatusModifiedEvent fires; the
        /// event also carries the flag's new value.
        /// </summary>
        public enum StatusModified
        {
            Unknown,
            CurrentlySyncingForClient,
            CurrentlySyncingWithServer,
            CurrentlyDoingWork,
            WaitingToCleanQueue,
            CurrentlySettingLibraryLoadBalancing,
            SyncOrchestratorSyncInProgress,
            AbortSyncBeforeStartingNew,
            ExecutingMakeSyncClientCall,
            ServerSessionStarted,
            ServerSessionEnded,
            LocalClientDetectingChanges,
            RemoteClientDetectingChanges
        }

        /// <summary>
        /// Flags for load-balancing work. Setting either one raises the shared status event, just
        /// as the outer flags do.
        /// </summary>
        public static class LoadBalanceQueue
        {
            private static Boolean _currentlyDoingLBWork;

            public static Boolean CurrentlyDoingLBWork
            {
                get
                {
                    return _currentlyDoingLBWork;
                }
                set
                {
                    _currentlyDoingLBWork = value;

                    // This is reported as CurrentlyDoingWork, not as a load-balancing-specific
                    // value, so subscribers receive it under that status.
                    ServiceSyncStatus.RaiseServiceSyncStatusModifiedEvent(ServiceSyncStatus.StatusModified.CurrentlyDoingWork, _currentlyDoingLBWork);
                }
            }

            private static Boolean _waitingToCleanQueue;

            public static Boolean WaitingToCleanQueue
            {
                get
                {
                    return _waitingToCleanQueue;
                }
                set
                {
                    _waitingToCleanQueue = value;

                    ServiceSyncStatus.RaiseServiceSyncStatusModifiedEvent(ServiceSyncStatus.StatusModified.WaitingToCleanQueue, _waitingToCleanQueue);
                }
            }
        }


        #endregion

        #region Private Static Fields

        /// <summary>
        /// Separate locks keep eSync and file-sync list operations from blocking each other; each
        /// lock guards only its own list.
        /// </summary>
        private static object _currentlyRunningESyncIdentifiersSyncLock = new object();
        private static object _currentlyRunningFileSyncIdentifiersSyncLock = new object();

        /// <summary>
        /// Backing fields for the public flag properties below. They are read and written without
        /// taking either lock.
        /// </summary>
        private static Boolean _currentlySyncingForClient = false;
        private static Boolean _currentlySyncingWithServer = false;
        private static Boolean _currentlySettingLibraryLoadBalancing = false;
        private static Boolean _syncOrchestratorSyncInProgress = false;
        private static Boolean _abortSyncBeforeStartingNew = false;
        private static Boolean _executingMakeSyncClientCall = false;

        private static Boolean _serverSessionStarted = false;
        private static Boolean _serverSessionEnded = false;
        private static Boolean _localClientDetectingChanges = false;
        private static Boolean _remoteClientDetectingChanges = false;
        #endregion 

        #region Static Constructor

        /// <summary>
        /// Creates both lists before any static member is used, so list operations never find them
        /// null.
        /// </summary>
        static ServiceSyncStatus()
        {
            CurrentlyRunningESyncIdentifiers = new List<UniqueESyncIdentifier>();
            CurrentlyRunningFileSyncIdentifiers = new List<UniqueFileSyncIdentifier>();
        }

        #endregion

        #region Public Static Methods

        /// <summary>
        /// There is no duplicate check, so the same profile and type can be added more than once,
        /// and each entry then needs its own removal.
        /// </summary>
        public static void AddToCurrentlyRunningESyncIdentifiers(SyncProfileActions profile, ESyncType type)
        {
            lock (_currentlyRunningESyncIdentifiersSyncLock)
            {
                CurrentlyRunningESyncIdentifiers.Add(new UniqueESyncIdentifier(profile, type));
            }
        }

        public static void RemoveFromCurrentlyRunningESyncIdentifiers(SyncProfileActions profile, ESyncType type)
        {
            DebugWriter.MarkMethodEntry("info");
            // The lookup and the removal take the lock separately. The instance the lookup
            // returns, which is the first equal entry, is the one passed to Remove.
            UniqueESyncIdentifier uniqueID = ServiceSyncStatus.FindInCurrentlyRunningESyncIdentifiers(profile, type);

            // When nothing matches, only a warning is written and no exception is raised.
            if (uniqueID != null)
            {
                lock (_currentlyRunningESyncIdentifiersSyncLock)
                {
                    ServiceSyncStatus.CurrentlyRunningESyncIdentifiers.Remove(uniqueID);
                }
            }
            else
                DebugWriter.WriteLine(WriterCategories.Join(new String[] { "esync", "warning" }), "identifier was NULL. This will be identified as a dead esync thread!");
        }

        /// <summary>
        /// Returns a snapshot of entries whose sync thread has ended, meaning it is not alive,
        /// aborted or stopped. Entries without a thread handle are never reported. The list is
        /// built under the lock, so callers can iterate it while other threads change the registry.
        /// </summary>
        public static List<UniqueESyncIdentifier> FindDeadESyncsInCurrentlyRunningESyncIdentifiers()
        {
            List<UniqueESyncIdentifier> deadThreadIdentifiers;

            lock (_currentlyRunningESyncIdentifiersSyncLock)
            {
                deadThreadIdentifiers = ServiceSyncStatus.CurrentlyRunningESyncIdentifiers
                                                         .Where(p => (
                                                                       p.GetSyncThreadHandle() != null                                            &&
                                                                       (
                                                                          p.GetSyncThreadHandle().IsAlive == false ||
                                                                          p.GetSyncThreadHandle().ThreadState == System.Threading.ThreadState.Aborted ||
                                                                          p.GetSyncThreadHandle().ThreadState == System.Threading.ThreadState.Stopped)
                                                                       )
                                                        ).ToList();
            }

            return deadThreadIdentifiers;
        }

        /// <summary>
        /// Builds a probe identifier from the arguments and returns the first entry that IsEqualTo
        /// reports as equal, or null. When duplicates exist, the earliest-added match wins.
        /// </summary>
        public static UniqueESyncIdentifier FindInCurrentlyRunningESyncIdentifiers(SyncProfileActions profile, ESyncType type)
        {
            UniqueESyncIdentifier searched = new UniqueESyncIdentifier(profile, type);
            UniqueESyncIdentifier found;

            lock (_currentlyRunningESyncIdentifiersSyncLock)
            {
                found = ServiceSyncStatus.CurrentlyRunningESyncIdentifiers.Where(p => p.IsEqualTo(searched)).FirstOrDefault();
            }

            return found;
        }

        /// <summary>
        /// Uses the same matching as the lookup above, reduced to whether any entry matches.
        /// </summary>
        public static Boolean PresentInCurrentlyRunningESyncIdentifiers(SyncProfileActions profile, ESyncType type)
        {
            UniqueESyncIdentifier searched = new UniqueESyncIdentifier(profile, type);
            Boolean found;

            lock (_currentlyRunningESyncIdentifiersSyncLock)
            {
                found = ServiceSyncStatus.CurrentlyRunningESyncIdentifiers.Where(p => p.IsEqualTo(searched)).Count() > 0;
            }

            return found;
        }

        /// <summary>
        /// Counts only eSync entries, so running file-sync entries never make this true.
        /// </summary>
        public static Boolean AnySyncsCurrentlyRunning()
        {
            Boolean found;

            lock (_currentlyRunningESyncIdentifiersSyncLock)
            {
                found = (ServiceSyncStatus.CurrentlyRunningESyncIdentifiers != null) && (ServiceSyncStatus.CurrentlyRunningESyncIdentifiers.Count > 0);
            }

            return found;
        }

        /// <summary>
        /// Use this before doing a deferable timed task.
        /// </summary>
        /// <returns></returns>
        public static Boolean AnySyncCurrentlyRunningLocallyOrRemotely()
        {
            // True when eSync entries exist or any of these five flags is set.
            // ServerSessionStarted, ExecutingMakeSyncClientCall and the load-balancing flags are
            // not checked here.
            return AnySyncsCurrentlyRunning() || 
                   ServiceSyncStatus.SyncOrchestratorSyncInProgress || 
                   ServiceSyncStatus.CurrentlySyncingWithServer || 
                   ServiceSyncStatus.CurrentlySyncingForClient ||
                   ServiceSyncStatus.LocalClientDetectingChanges ||
                   ServiceSyncStatus.RemoteClientDetectingChanges;
        }

        public static Boolean LoadBalancerActiveOrWorkQueueNotEmpty()
        {
            // Also checks SyncStorage.ServiceState, so queued items count as busy even when no
            // load-balancing work is active.
            return ServiceSyncStatus.LoadBalanceQueue.CurrentlyDoingLBWork || SyncStorage.ServiceState.AnyListContainsItems();
        }

        /// <summary>
        /// Deferable timed tasks wait only on running syncs. Site indexing below also waits on
        /// load-balancing work and on queued items.
        /// </summary>
        public static Boolean TooBusyForDeferableTimedTasks()
        {
            return ServiceSyncStatus.AnySyncCurrentlyRunningLocallyOrRemotely();
        }

        public static Boolean TooBusyForSiteIndexing()
        {
            return ServiceSyncStatus.AnySyncCurrentlyRunningLocallyOrRemotely() || ServiceSyncStatus.LoadBalancerActiveOrWorkQueueNotEmpty();
        }



        #endregion

        #region Public Static Methods (File Sync)

        /// <summary>
        /// Like the eSync registry, this adds without checking for an existing equal entry.
        /// </summary>
        public static void AddToCurrentlyRunningFileSyncIdentifiers(String localFilePath, String remoteFilePath, String localServerName, String remoteServerName)
        {
            lock (_currentlyRunningFileSyncIdentifiersSyncLock)
            {
                CurrentlyRunningFileSyncIdentifiers.Add(new UniqueFileSyncIdentifier(localFilePath, remoteFilePath, localServerName, remoteServerName));
            }
        }

        public static void RemoveFromCurrentlyRunningFileSyncIdentifiers(String localFilePath, String remoteFilePath, String localServerName, String remoteServerName)
        {
            // A missing entry is ignored silently here, unlike the eSync removal, which logs a
            // warning.
            UniqueFileSyncIdentifier uniqueID = ServiceSyncStatus.FindInCurrentlyRunningFileSyncIdentifiers(localFilePath, remoteFilePath, localServerName, remoteServerName);

            if (uniqueID != null)
            {
                lock (_currentlyRunningFileSyncIdentifiersSyncLock)
                {
                    ServiceSyncStatus.CurrentlyRunningFileSyncIdentifiers.Remove(uniqueID);
                }
            }
        }

        public static UniqueFileSyncIdentifier FindInCurrentlyRunningFileSyncIdentifiers(String localFilePath, String remoteFilePath, String localServerName, String remoteServerName)
        {
            UniqueFileSyncIdentifier searched = new UniqueFileSyncIdentifier(localFilePath, remoteFilePath, localServerName, remoteServerName);
            UniqueFileSyncIdentifier found;

            lock (_currentlyRunningFileSyncIdentifiersSyncLock)
            {
                found = ServiceSyncStatus.CurrentlyRunningFileSyncIdentifiers.Where(p => p.IsEqualTo(searched)).FirstOrDefault();
            }

            return found;
        }

        public static Boolean PresentInCurrentlyRunningFileSyncIdentifiers(String localFilePath, String remoteFilePath, String localServerName, String remoteServerName)
        {
            UniqueFileSyncIdentifier searched = new UniqueFileSyncIdentifier(localFilePath, remoteFilePath, localServerName, remoteServerName);
            Boolean found;

            lock (_currentlyRunningFileSyncIdentifiersSyncLock)
            {
                found = ServiceSyncStatus.CurrentlyRunningFileSyncIdentifiers.Where(p => p.IsEqualTo(searched)).Count() > 0;
            }

            return found;
        }

        /// <summary>
        /// Matches with SyncProfileLBMatcher.SyncedFolderPathsOverlapForLB instead of IsEqualTo, so
        /// any running file sync that the matcher pairs with the profile makes this true.
        /// </summary>
        public static Boolean PresentInCurrentlyRunningFileSyncIdentifiers(LoadBalancingProfile profile)
        {
            Boolean found;

            lock (_currentlyRunningFileSyncIdentifiersSyncLock)
            {
                found = ServiceSyncStatus.CurrentlyRunningFileSyncIdentifiers.Where(p => SyncProfileLBMatcher.SyncedFolderPathsOverlapForLB(p, profile)).Count() > 0;
            }

            return found;
        }

        #endregion

        #region Private Static Fields (File Sync)

        /// <summary>
        /// File-sync registry, guarded by _currentlyRunningFileSyncIdentifiersSyncLock and created
        /// in the static constructor.
        /// </summary>
        private static List<UniqueFileSyncIdentifier> CurrentlyRunningFileSyncIdentifiers { get; set; }

        #endregion

        #region Public Static Methods (Flow Control)

        /// <summary>
        /// Returns true only when the eSync registry holds an entry equal to this profile and type.
        /// In that case it first logs and saves a SyncAlreadyInProgress warning status for the
        /// profile. Otherwise it returns false. An empty registry skips the lookup altogether.
        /// </summary>
        public static ActionResultBoolean SyncAlreadyInProgress(SyncProfileActions profile, ESyncType type)
        {
            DebugWriter.MarkMethodEntry("esync");

            ActionResultBoolean actionResult = new ActionResultBoolean();

            if (ServiceSyncStatus.AnySyncsCurrentlyRunning())
            {
                if (ServiceSyncStatus.PresentInCurrentlyRunningESyncIdentifiers(profile, type))
                {
                    DebugWriter.WriteLine(WriterCategories.Join(new String[] { "esync", "warning" }), "Exiting as another eSync is already in progress for the same site combination...");
                    SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.SyncAlreadyInProgress, profile.RequestState.StatusInfo, StatusType.Warning);

                    actionResult.ReturnValue = true;
                    return actionResult;
                }
                else
                    DebugWriter.WriteLine("esync", "PresentInCurrentlyRunningESyncIdentifiers(profile) = FALSE");
            }
            else
                DebugWriter.WriteLine("esync", "ESyncInProgress = FALSE");

            actionResult.ReturnValue = false;
            return actionResult;
        }

        #endregion

        #region Public Static Events

        /// <summary>
        /// Raised after every flag set, even when the value did not change. Handlers receive the
        /// status and the value just stored.
        /// </summary>
        public static event Action<StatusModified, Boolean> ServiceSyncStatusModifiedEvent;

        /// <summary>
        /// Handler exceptions are written to the console and swallowed, so a setter never throws
        /// because of a subscriber. A throwing handler does stop later handlers in the invocation
        /// list from running.
        /// </summary>
        private static void RaiseServiceSyncStatusModifiedEvent(StatusModified status, Boolean value)
        {
            //raise the event
            if (ServiceSyncStatusModifiedEvent != null)
            {
                try
                {
                    ServiceSyncStatusModifiedEvent(status, value);
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine("RaiseServiceSyncStatusModifiedEvent() threw error", ex);
                }
            }
        }

        #endregion

        #region Public Static Properties

        /// <summary>
        /// A plain property that raises no event; it stays null until something assigns it.
        /// </summary>
        public static DateTime? LastSyncTime { get; set; }

        /// <summary>
        /// Each flag setter stores the value before raising the event, so a handler that reads the
        /// property sees the new value.
        /// </summary>
        public static Boolean LocalClientDetectingChanges
        {
            get
            {
                return _localClientDetectingChanges;
            }
            set
            {
                _localClientDetectingChanges = value;
                RaiseServiceSyncStatusModifiedEvent(StatusModified.LocalClientDetectingChanges, _localClientDetectingChanges);
            }
        }

        public static Boolean RemoteClientDetectingChanges
        {
            get
            {
                return _remoteClientDetectingChanges;
            }
            set
            {
                _remoteClientDetectingChanges = value;
                RaiseServiceSyncStatusModifiedEvent(StatusModified.RemoteClientDetectingChanges, _remoteClientDetectingChanges);
            }
        }

        public static Boolean ServerSessionStarted
        {
            get
            {
                return _serverSessionStarted;
            }
            set
            {
                _serverSessionStarted = value;
                RaiseServiceSyncStatusModifiedEvent(StatusModified.ServerSessionStarted, _serverSessionStarted);
            }
        }

        public static Boolean ServerSessionEnded
        {
            get
            {
                return _serverSessionEnded;
            }
            set
            {
                _serverSessionEnded = value;
                RaiseServiceSyncStatusModifiedEvent(StatusModified.ServerSessionEnded, _serverSessionEnded);
            }
        }

        public static Boolean ExecutingMakeSyncClientCall
        {
            get
            {
                return _executingMakeSyncClientCall;
            }
            set
            {
                _executingMakeSyncClientCall = value;
                RaiseServiceSyncStatusModifiedEvent(StatusModified.ExecutingMakeSyncClientCall, _executingMakeSyncClientCall);
            }
        }

        public static Boolean AbortSyncBeforeStartingNew
        {
            get
            {
                return _abortSyncBeforeStartingNew;
            }
            set
            {
                _abortSyncBeforeStartingNew = value;
                RaiseServiceSyncStatusModifiedEvent(StatusModified.AbortSyncBeforeStartingNew, _abortSyncBeforeStartingNew);
            }
        }

        public static Boolean SyncOrchestratorSyncInProgress
        {
            get
            {
                return _syncOrchestratorSyncInProgress;
            }
            set
            {
                _syncOrchestratorSyncInProgress = value;
                RaiseServiceSyncStatusModifiedEvent(StatusModified.SyncOrchestratorSyncInProgress, _syncOrchestratorSyncInProgress);
            }
        }

        public static Boolean CurrentlySyncingForClient
        {
            get
            {
                return _currentlySyncingForClient;
            }
            set
            {
                _currentlySyncingForClient = value;
                RaiseServiceSyncStatusModifiedEvent(StatusModified.CurrentlySyncingForClient, _currentlySyncingForClient);
            }
        }

        public static Boolean CurrentlySyncingWithServer
        {
            get
            {
                return _currentlySyncingWithServer;
            }
            set
            {
                _currentlySyncingWithServer = value;
                RaiseServiceSyncStatusModifiedEvent(StatusModified.CurrentlySyncingWithServer, _currentlySyncingWithServer);
            }
        }

        public static Boolean CurrentlySettingLibraryLoadBalancing
        {
            get
            {
                return _currentlySettingLibraryLoadBalancing;
            }
            set
            {
                _currentlySettingLibraryLoadBalancing = value;
                RaiseServiceSyncStatusModifiedEvent(StatusModified.CurrentlySettingLibraryLoadBalancing, _currentlySettingLibraryLoadBalancing);
            }
        }

        /// <summary>
        /// eSync registry, guarded by _currentlyRunningESyncIdentifiersSyncLock and created in the
        /// static constructor.
        /// </summary>
        private static List<UniqueESyncIdentifier> CurrentlyRunningESyncIdentifiers { get; set; }

        #endregion
    }
}
