using System;
using System.Linq;
using Jallavik.DbSync.Core;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// DbSync framework specific communication helper functions
    /// </summary>
    internal static class RowVersionHelper
    {
        // This sets the starting sync row version, which indicates upto what extent of data need to be synchronized in the database
        internal static void SetSyncRowVersion<T>(T profile, DataSyncStatisticsList statisticsSet, string scopeName) where T:class
        {
            // We should not assume scope name is available to us
            // statisticsSet is expected to have Local and Remote contained list of DataSyncStatistics table
            if (statisticsSet != null)
            {
                DebugWriter.WriteLine("dbsync",
                               string.Format("statisticsSet={0}",
                                             StateExtractor.GetPropertyValues(statisticsSet, 1000)));
            }
            else
            {
                return;
            }

            var statistics = statisticsSet.FirstOrDefault(p => p.ScopeName == scopeName);
            if (statistics != null)
            {
                DebugWriter.WriteLine("dbsync",
                                      string.Format("LocalStartingRowVersion={0}, RemoteStartingRowVersion={1}",
                                                    statistics.LocalMinActiveRowVersion,
                                                    statistics.RemoteMinActiveRowVersion));
                if (profile is BasicSyncProfile)
                {
                    // we are getting the value for the local Minimum Active Row Version so the bulk of changes be sent to the Cloud. (Cloud should always have a greater row version)
                    (profile as BasicSyncProfile).MinRowVersion = statistics.LocalMinActiveRowVersion;
                    (profile as BasicSyncProfile).MinRemoteRowVersion = statistics.RemoteMinActiveRowVersion;
                }
                else if (profile is MultiSiteSyncParameters)
                {
                    (profile as MultiSiteSyncParameters).MinRowVersion = statistics.LocalMinActiveRowVersion;
                    (profile as MultiSiteSyncParameters).MinRemoteRowVersion = statistics.RemoteMinActiveRowVersion;
                }
                else if (profile is SyncProfileActions)
                {
                    (profile as SyncProfileActions).MinRowVersion = statistics.LocalMinActiveRowVersion;
                    (profile as SyncProfileActions).MinRemoteRowVersion = statistics.RemoteMinActiveRowVersion;
                }
            }
        }

    }
}
