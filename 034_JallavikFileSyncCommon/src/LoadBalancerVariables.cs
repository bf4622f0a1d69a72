/*
 * Holds process-wide load-balancer bookkeeping in static members: a list of file or folder names
 * that a sending server is about to transmit, and a lookup of stop details that carry
 * load-balancing profiles. Each collection has its own lock object, and public properties expose
 * both the collections and their locks so outside code can lock the same object. Pending entries
 * are matched case-insensitively on name and server, and a cleanup drops entries older than a
 * configured number of days. IsAnybodySyncingSameSetOfFolders checks the stop-detail lookup first
 * and then this server's running syncs to decide whether folder sets overlap.
 */
#region

using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Sync.Framework;
using Jallavik.WindowsServices.Common;

#endregion

namespace Jallavik.FileSync.Common
{
    public class LoadBalancerVariables
    {
        /// <summary>
        /// Set while CleanUpIgnoredFiles runs so an overlapping call returns at once;
        /// CleaningUpIgnoredFiles reports it.
        /// </summary>
        private static bool _ignoredFilesListCleanUpTimerRunning = false;

        /// <summary>
        /// Every access in this class takes the companion lock on the next line.
        /// </summary>
        private static Dictionary<string, LoadBalancerStopDetail> _clientLoadBalancerStopDetailsLookUp = new Dictionary<string, LoadBalancerStopDetail>();
        private static object _clientLoadBalancerStopDetailsLookUpSyncLock = new object();

        /// <summary>
        /// Add keeps at most one entry per case-insensitive pair of entity name and sending server.
        /// </summary>
        private static List<EntityBeingSentViaLoadBalancerSync> _filesOrFoldersGoingToBeSentByLBClient = new List<EntityBeingSentViaLoadBalancerSync>();
        private static object _filesOrFoldersGoingToBeSentByLBClientSyncLock = new object();

        public static bool CleaningUpIgnoredFiles()
        {
            return _ignoredFilesListCleanUpTimerRunning;
        }

        public static bool HaveAnythingToCleanUp()
        {
            // The empty-list check runs before the lock, so an empty list never waits on it.
            if (_filesOrFoldersGoingToBeSentByLBClient == null || _filesOrFoldersGoingToBeSentByLBClient.Count < 1)
            {
                return false;
            }

            List<EntityBeingSentViaLoadBalancerSync> rows;
            lock (_filesOrFoldersGoingToBeSentByLBClientSyncLock)
            {
                // Adding the negated age moves the cutoff back from now; for example an age of 2
                // gives UtcNow minus 48 hours, and only entries created at or before that instant
                // are selected.
                rows = _filesOrFoldersGoingToBeSentByLBClient
                    .AsParallel()
                    .Where(p => p.TimeCreated <= DateTime.UtcNow.AddDays(CommonConfig.FileWatcherIgnoredFilesCleanupAgeDays() * -1))
                    .ToList();
                return Safe.List(rows);
            }
        }

        public static bool LoadBalancingEnabled()
        {
            // Any one of the three configuration flags turns load balancing on.
            return CommonConfig.GetLoadBalancingEnabledFlag() || CommonConfig.GetLibraryLoadBalancingEnabledFlag() || CommonConfig.GetAssetsLoadBalancingEnabledFlag();
        }

        public static void CleanUpIgnoredFiles()
        {
            // Returns at once while a cleanup is already in progress; the finally block clears the
            // flag even if the removal throws.
            if (_ignoredFilesListCleanUpTimerRunning)
            {
                return;
            }

            try
            {
                _ignoredFilesListCleanUpTimerRunning = true;

                lock (_filesOrFoldersGoingToBeSentByLBClientSyncLock)
                {
                    // Uses the same age cutoff as HaveAnythingToCleanUp, and the result is a
                    // separate list so removing from the source list does not disturb it.
                    List<EntityBeingSentViaLoadBalancerSync> rows = _filesOrFoldersGoingToBeSentByLBClient
                        .AsParallel()
                        .Where(p => p.TimeCreated <= DateTime.UtcNow.AddDays(CommonConfig.FileWatcherIgnoredFilesCleanupAgeDays() * -1))
                        .ToList();

                    if (rows != null && rows.Count > 0)
                    {
                        for (int i = 0; i < rows.Count; i++)
                        {
                            // Removal matches on name and server rather than object identity.
                            _filesOrFoldersGoingToBeSentByLBClient.RemoveAll(p => string.Compare(p.EntityName, rows[i].EntityName, true) == 0 && string.Compare(p.SendingServerName, rows[i].SendingServerName, true) == 0);
                        }
                    }
                }
            }
            finally
            {
                _ignoredFilesListCleanUpTimerRunning = false;
            }
        }

        public static bool FilesOrFoldersGoingToBeSentByLBClientContainsFile(string fileName)
        {
            lock (_filesOrFoldersGoingToBeSentByLBClientSyncLock)
            {
                // Matches the name from any sending server; the overload below also requires the
                // server to match.
                return (_filesOrFoldersGoingToBeSentByLBClient.Exists(p => string.Compare(p.EntityName, fileName, true) == 0));
            }
        }

        public static bool FilesOrFoldersGoingToBeSentByLBClientContainsFile(string fileName, string serverName)
        {
            lock (_filesOrFoldersGoingToBeSentByLBClientSyncLock)
            {
                return (_filesOrFoldersGoingToBeSentByLBClient.Exists(p => string.Compare(p.EntityName, fileName, true) == 0 && string.Compare(p.SendingServerName, serverName, true) == 0));
            }
        }

        public static void AddToFilesOrFoldersGoingToBeSentByLBClient(string fileName, string serverName)
        {
            lock (_filesOrFoldersGoingToBeSentByLBClientSyncLock)
            {
                // The existence check and the add share one lock, so two threads cannot both add
                // the same pair. Only name and server are set on the new entry.
                if (!_filesOrFoldersGoingToBeSentByLBClient.Exists(p => string.Compare(p.EntityName, fileName, true) == 0 && string.Compare(p.SendingServerName, serverName, true) == 0))
                {
                    _filesOrFoldersGoingToBeSentByLBClient.Add(new EntityBeingSentViaLoadBalancerSync {EntityName = fileName, SendingServerName = serverName});
                }
            }
        }

        public static void RemoveFromFilesOrFoldersGoingToBeSentByLBClient(string fileName, string serverName)
        {
            lock (_filesOrFoldersGoingToBeSentByLBClientSyncLock)
            {
                _filesOrFoldersGoingToBeSentByLBClient.RemoveAll(p => string.Compare(p.EntityName, fileName, true) == 0 && string.Compare(p.SendingServerName, serverName, true) == 0);
            }
        }

        public static void RemoveFromFilesOrFoldersGoingToBeSentByLBClient(string serverName)
        {
            lock (_filesOrFoldersGoingToBeSentByLBClientSyncLock)
            {
                // Drops every pending entry from one sending server, whatever the name.
                _filesOrFoldersGoingToBeSentByLBClient.RemoveAll(p => string.Compare(p.SendingServerName, serverName, true) == 0);
            }
        }

        public static int GetClientLoadBalancerStopDetailsLookUpCount()
        {
            lock (_clientLoadBalancerStopDetailsLookUpSyncLock)
            {
                return _clientLoadBalancerStopDetailsLookUp.Count;
            }
        }

        public static bool IsAnybodySyncingSameSetOfFolders(bool enable, string clientName, LoadBalancingProfile profile)
        {
            // The overlap checks run only when enable is false.
            if (enable)
            {
                return false;
            }

            lock (ClientLoadBalancerStopDetailsLookUpSyncLock)
            {
                foreach (var loadBalancerStopDetail in ClientLoadBalancerStopDetailsLookUp)
                {
                    var loadBalancingProfiles = loadBalancerStopDetail.Value.Profiles;
                    // Stop details without a profile list cannot overlap and are skipped.
                    if (loadBalancingProfiles == null)
                    {
                        continue;
                    }

                    // Keeps the first profile whose synced folder paths overlap the given one,
                    // according to SyncProfileLBMatcher, so its sending server and files can be
                    // logged.
                    var profileOfDifferentClientSync = loadBalancingProfiles.Where(p => SyncProfileLBMatcher.SyncedFolderPathsOverlapForLB(p, profile)).FirstOrDefault();

                    if (profileOfDifferentClientSync != null)
                    {
                        DebugWriter.WriteLine(WriterCategories.Join(new[] { DebugWriterCategory.LogWarning, DebugWriterCategory.LoadBalance }), "*******************************************************************");
                        DebugWriter.WriteLine(WriterCategories.Join(new[] { DebugWriterCategory.LogWarning, DebugWriterCategory.LoadBalance }), string.Format("Returning TRUE for server {0} as ANOTHER client {1} is trying to sync the same/sub set of folders: {2}", clientName, profileOfDifferentClientSync.GetSendingServerName(), profileOfDifferentClientSync.GetFilesBeingSent()));
                        DebugWriter.WriteLine(WriterCategories.Join(new[] { DebugWriterCategory.LogWarning, DebugWriterCategory.LoadBalance }), "*******************************************************************");
                        return true;
                    }
                }
            }

            // Runs after the stop-detail lock is released; true means this server is already
            // running a sync on an overlapping folder set.
            if (ServiceSyncStatus.PresentInCurrentlyRunningFileSyncIdentifiers(profile))
            {
                DebugWriter.WriteLine(WriterCategories.Join(new[] { DebugWriterCategory.LogWarning, DebugWriterCategory.LoadBalance }), "*******************************************************************");
                DebugWriter.WriteLine(WriterCategories.Join(new[] { DebugWriterCategory.LogWarning, DebugWriterCategory.LoadBalance }), string.Format("Returning TRUE for server {0} as THIS SERVER is syncing the same/sub set of folders with another server right now. Files: {1}", clientName, profile.GetFilesBeingSent()));
                DebugWriter.WriteLine(WriterCategories.Join(new[] { DebugWriterCategory.LogWarning, DebugWriterCategory.LoadBalance }), "*******************************************************************");
                return true;
            }

            // Reached only when neither the stop details nor this server's running syncs overlap
            // the profile.
            return false;
        }

        /// <summary>
        /// Outside code that reads or changes this dictionary shares the lock exposed below, as
        /// IsAnybodySyncingSameSetOfFolders does.
        /// </summary>
        public static Dictionary<string, LoadBalancerStopDetail> ClientLoadBalancerStopDetailsLookUp
        {
            get { return _clientLoadBalancerStopDetailsLookUp; }
        }

        public static object ClientLoadBalancerStopDetailsLookUpSyncLock
        {
            get { return _clientLoadBalancerStopDetailsLookUpSyncLock; }
        }

        /// <summary>
        /// Outside code that reads or changes this list shares the lock exposed below, as every
        /// method in this class does.
        /// </summary>
        public static List<EntityBeingSentViaLoadBalancerSync> FilesOrFoldersGoingToBeSentByLBClient
        {
            get { return _filesOrFoldersGoingToBeSentByLBClient; }
        }

        public static object FilesOrFoldersGoingToBeSentByLBClientSyncLock
        {
            get { return _filesOrFoldersGoingToBeSentByLBClientSyncLock; }
        }
    }
}
