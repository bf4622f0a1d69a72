/*
 * Turns database sync progress events into status records and forwards each event to the local
 * notification handler. Each event writes two records through the profile kept by the base class.
 * The first is a general progress entry. The second is a database entry whose message begins with
 * a direction tag.
 */
using Jallavik.DbSync.Core;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{
    using System;

    [Serializable]
    internal class DataSyncProgressEventHandler : BaseSyncEventHandler
    {
        internal DataSyncProgressEventHandler(ISyncProfile profile) : base(profile)
        {
        }

        internal void DataSyncProgress(object sender, DataSyncProgressEventArgs e)
        {
            try
            {
                // Percentage comes from the parser, not from CompletedWork and TotalWork directly.
                long completedWorkPercentage = DataSyncProgressEventArgsParser.GetPercentCompletedWork(e);
                DebugWriter.WriteLine(string.Format("DataSync is in progress ({0}). Completed '{1}' out of total work '{2}'. CompletedWorkPercentage='{3}'", e.SyncRequest.Direction, e.CompletedWork, e.TotalWork, completedWorkPercentage));

                SyncStatusInfoList.SaveSyncInformation(_profile, SyncStatusCode.DATA_SYNC_IN_PROGRESS, _profile.RequestState.StatusInfo, StatusType.SYNC_PROGRESS, string.Format("Direction={0},CompletedWork={1},TotalWork={2},CompletedWorkPercentage={3}", e.SyncRequest.Direction, e.CompletedWork, e.TotalWork, completedWorkPercentage), "");

                // The database message is tag|percent|log, so an Up request at 40 percent gives
                // "dbUp|40|" followed by the event's log text.
                if (e.SyncRequest.Direction == DbSync.Core.Enum.Direction.Up)
                {
                    SyncStatusInfoList.SaveSyncInformation(_profile, SyncStatusCode.DATABASE_PROGRESS, _profile.RequestState.StatusInfo, StatusType.DATABASE, "dbUp|" + completedWorkPercentage.ToString() + "|" + e.Log, "");
                }
                else if (e.SyncRequest.Direction == DbSync.Core.Enum.Direction.Down)
                {
                    SyncStatusInfoList.SaveSyncInformation(_profile, SyncStatusCode.DATABASE_PROGRESS, _profile.RequestState.StatusInfo, StatusType.DATABASE, "dbDn|" + completedWorkPercentage.ToString() + "|" + e.Log, "");
                }
                else
                {
                    SyncStatusInfoList.SaveSyncInformation(_profile, SyncStatusCode.DATABASE_PROGRESS, _profile.RequestState.StatusInfo, StatusType.DATABASE, "dbDnUp|" + completedWorkPercentage.ToString() + "|" + e.Log, "");
                }

                // Notification goes out only after both records are saved, so if a save throws, no
                // notification is sent.
                ESyncNotificationStrategyLocalHandler.OnLocalDatabaseSyncProgress(e);
            }
            catch
            {
                // Exceptions are counted and rethrown to the code that raised the event.
                JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
                throw;
            }
        }
    }
}
