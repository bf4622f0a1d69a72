using System;
using System.Diagnostics;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.CoreService;

namespace JallavikEsync
{
    /// <summary>
    /// Subclasses ESyncNotificationStrategy; each override either writes a fixed entry to the
    /// Windows Application event log and then calls the base method, or only forwards to the base
    /// method.
    /// </summary>
    class JallavikEsyncTest : ESyncNotificationStrategy
    {
        #region DB Sync

        public override void OnAfterDatabaseSyncRunCompleteFromLocal(SyncProfile syncProfileData)
        {
            // A new EventLog is opened on every call and disposed by the using block before the
            // base call runs, so no log handle is kept between notifications.
            using (EventLog eventLog = new EventLog("Application"))
            {
                // WriteEntry needs Source to be set first, or the call fails.
                eventLog.Source = "Application";
                // The message names the handler. That is the only way to tell these entries apart,
                // since every write here uses the same source and the Information entry type.
                eventLog.WriteEntry("ESyncStrategy.NexusSync - OnAfterDatabaseSyncRunCompleteFromLocal", EventLogEntryType.Information);
            }
            // The base call comes after logging, so the entry is written even if the base method
            // throws.
            base.OnAfterDatabaseSyncRunCompleteFromLocal(syncProfileData);
        }
        /// <summary>
        /// The exception is passed to the base unchanged. The log entry records only the handler
        /// name, not the exception's message.
        /// </summary>
        public override void OnAfterDatabaseSyncRunErrorFromLocal(Exception ex, SyncProfile syncProfileData)
        {
            using (EventLog eventLog = new EventLog("Application"))
            {
                eventLog.Source = "Application";
                eventLog.WriteEntry("ESyncStrategy.NexusSync - OnAfterDatabaseSyncRunErrorFromLocal", EventLogEntryType.Information);
            }
            base.OnAfterDatabaseSyncRunErrorFromLocal(ex, syncProfileData);
        }

        /// <summary>
        /// Only forwards to the base; this error callback writes nothing to the event log.
        /// </summary>
        public override void OnAfterESyncRunErrorFromLocal(Exception ex, SyncSpecificDetails details, SyncProfile syncProfileData)
        {
            base.OnAfterESyncRunErrorFromLocal(ex, details, syncProfileData);
        }

        /// <summary>
        /// Writes one entry per progress report, so the log grows with the number of local progress
        /// callbacks raised.
        /// </summary>
        public override void OnLocalDatabaseSyncProgress(DatabaseSyncProgress syncProgress, SyncProfile syncProfileData)
        {
            using (EventLog eventLog = new EventLog("Application"))
            {
                eventLog.Source = "Application";
                eventLog.WriteEntry("ESyncStrategy.NexusSync - OnLocalDatabaseSyncProgress", EventLogEntryType.Information);
            }
            base.OnLocalDatabaseSyncProgress(syncProgress, syncProfileData);
        }

        /// <summary>
        /// Peer progress is forwarded without logging, unlike local progress above.
        /// </summary>
        public override void OnPeerDatabaseSyncProgress(DatabaseSyncProgress syncProgress, SyncProfile syncProfileData)
        {
            base.OnPeerDatabaseSyncProgress(syncProgress, syncProfileData);
        }
        #endregion

        #region Local

        /// <summary>
        /// Logs the completion of a local eSync run, then hands details and profile to the base
        /// method.
        /// </summary>
        public override void OnAfterESyncRunCompleteFromLocal(SyncSpecificDetails details, SyncProfile syncProfileData)
        {
            using (EventLog eventLog = new EventLog("Application"))
            {
                eventLog.Source = "Application";
                eventLog.WriteEntry("ESyncStrategy.NexusSync - OnAfterESyncRunCompleteFromLocal", EventLogEntryType.Information);
            }
            base.OnAfterESyncRunCompleteFromLocal(details, syncProfileData);
        }

        #endregion
    }
}
