#region

using System;
using System.Collections.Generic;
using Jallavik.WindowsServices.Common;

#endregion

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Holds the EWS (JallavikWindowsService) memory. 
    /// This is the best way to remember states across the EWS instance.
    /// </summary>
    public static class EwsMemoryState
    {
        /// <summary>
        /// Created by the static constructor, so it is never null unless a caller assigns null.
        /// </summary>
        private static List<SiteWithLBLicenseIssue> _sitesWithLbLicenseIssue;

        public static List<SiteWithLBLicenseIssue> SitesWithLBLicenseIssue
        {
            get { return _sitesWithLbLicenseIssue; }
            set { _sitesWithLbLicenseIssue = value; }
        }

        /**
         * Making preset in non-generic circumstances for reliability. 
         * Proper generic checks like below did not work earlier well for 'ServiceStartCompleted'. 
         * When App.Close was triggering on startup, some EWS instances where intermittently showing ServiceStartCompleted as FALSE
         * even when it was set to TRUE which prevented such EWS instances from taking on any work at all.
         * Just to be safe we are changing few things as below:
         * --> These properties are 'initialized' to NULL.
         * --> NonSecureServicesInitialized and SecureServicesInitialized are checked before executing work.
         */

        /// <summary>
        /// Defines whether the NonSecure JALLAVIK services were started up properly or not. It shouldn't take more than few seconds for them to start up.
        /// </summary>
        public static bool? NonSecureServicesInitialized { get; set; }

        /// <summary>
        /// True when the file sync talks to the remote services over their non-SSL (Mtom) endpoints.
        /// </summary>
        public static bool EnableNonSSLEndpoints { get; set; }

        /// <summary>
        /// Defines whether we are done attempting to start E-Sync or not
        /// </summary>
        public static bool? ServiceStartCompleted { get; set; }

        /// <summary>
        ///  Defines whether E-Sync service start-up was successful or not
        ///  Once is 'completed', it may or may 'NOT' have started up successfully
        /// </summary>
        public static bool? ServiceStartSuccessfullyCompleted { get; set; }

        /// <summary>
        /// Scheduled all pending syncs at Service Start
        /// </summary>
        public static bool? ScheduledAllPendingSync { get; set; }

        /// <summary>
        /// Defines whether the FileWatcher has started to process the file system events or not
        /// </summary>
        public static bool? StartedFileSystemWatchers { get; set; }

        /// <summary>
        /// Contains the NonSecure start-up failure message if any
        /// </summary>
        public static Exception NonSecureServicesFailureException { get; set; }

        /// <summary>
        /// Defines whether the Secure JALLAVIK services were started up properly or not. It can take a while startup up.
        /// </summary>
        public static bool? SecureServicesInitialized { get; set; }

        /// <summary>
        /// Contains the Secure start-up failure message if any
        /// </summary>
        public static Exception SecureServicesFailureException { get; set; }

        /// <summary>
        /// Defines whether the E-Sync queue was built at EWS start-up or not
        /// </summary>
        public static bool? SyncQueueInitialized { get; set; }

        /// <summary>
        /// The sync lock for the Locked knowledge file collection
        /// </summary>
        public static object LockedFileSyncKnowledgeFileNamesSyncLock { get; set; }

        /// <summary>
        /// Collection to keep track of 'locked' (in use) knowledge files
        /// </summary>
        public static List<string> LockedFileSyncKnowledgeFileNames { get; set; }

        /// <summary>
        /// This is a static constructor. 
        /// Static constructors are called automatically to initialize the class before the first instance is created or any static members are referenced.
        /// In other words, a static constructor initializes the SitesWithLBLicenseIssue list and LockedFileSyncKnowledgeFileNames list automatically.
        /// </summary>
        static EwsMemoryState()
        {
            SitesWithLBLicenseIssue = new List<SiteWithLBLicenseIssue>();

            LockedFileSyncKnowledgeFileNamesSyncLock = new object();
            // The lock makes no difference inside the static constructor, which the runtime
            // already runs only once.
            lock (LockedFileSyncKnowledgeFileNamesSyncLock)
            {
                LockedFileSyncKnowledgeFileNames = new List<string>();
            }
        }

        /// <summary>
        /// Each entry is the lower-cased name followed by the lock ID, so the same file can be
        /// locked once per lock ID.
        /// </summary>
        public static void AddToLockedFileSyncKnowledgeFileNames(string name, Guid lockId)
        {
            // Empty names and empty lock IDs are ignored so they never enter the list.
            if (string.IsNullOrEmpty(name))
            {
                return;
            }

            if (lockId == Guid.Empty)
            {
                DebugWriter.WriteLine(WriterCategories.Join(new[] { DebugWriterCategory.LogWarning, DebugWriterCategory.FileSync }), "lockId is empty");
                return;
            }

            lock (LockedFileSyncKnowledgeFileNamesSyncLock)
            {
                // Duplicates are allowed; adding the same name and lock ID twice needs two
                // removals.
                LockedFileSyncKnowledgeFileNames.Add(string.Concat(name.ToLower(), lockId.ToString()));
                DebugWriter.WriteLine(DebugWriterCategory.FileSync, "Locked knowledge file: " + name.ToLower());
            }
        }

        public static void RemoveFromLockedFileSyncKnowledgeFileNames(string name, Guid lockId)
        {
            if (string.IsNullOrEmpty(name))
            {
                return;
            }

            if (lockId == Guid.Empty)
            {
                DebugWriter.WriteLine(WriterCategories.Join(new[] { DebugWriterCategory.LogWarning, DebugWriterCategory.FileSync }), "lockId is empty");
                return;
            }

            lock (LockedFileSyncKnowledgeFileNamesSyncLock)
            {
                // Removes only the first matching entry, which balances exactly one earlier Add.
                LockedFileSyncKnowledgeFileNames.Remove(string.Concat(name.ToLower(), lockId.ToString()));
                DebugWriter.WriteLine(DebugWriterCategory.FileSync, "Unlocked knowledge file: " + name.ToLower());
            }
        }

        public static bool ExistsInLockedFileSyncKnowledgeFileNames(string name, Guid? lockId)
        {
            if (string.IsNullOrEmpty(name))
            {
                return false;
            }

            //By ignoring lockId (userId + serverId), a check is performed only for syncs which have the same set of folders
            if (lockId == null)
            {
                // With no lock ID, any entry containing the name counts, including entries for
                // other file names that merely contain it as a substring.
                lock (LockedFileSyncKnowledgeFileNamesSyncLock)
                {
                    return (LockedFileSyncKnowledgeFileNames.Exists(p => p.IndexOf(name.ToLower()) > -1));
                }
            }

            lock (LockedFileSyncKnowledgeFileNamesSyncLock)
            {
                // With a lock ID, entries held under that same lock ID are excluded, so a caller
                // does not block on its own lock.
                return
                    (LockedFileSyncKnowledgeFileNames.Exists(p => (p.IndexOf(name.ToLower()) > -1) && (string.Compare(p, name.ToLower() + lockId.ToString(), true) != 0)));
            }
        }
    }
}
