/*
 * Closes a sync session on both databases, passing a statistics dictionary to each.
 * FinalizeSession looks up the scope's DataSyncStatistics from the client. It fills the shared
 * dictionary with local-side values and download counts for the local database, then swaps the
 * side-specific keys for remote-side values and upload counts before finalizing the remote
 * database. Keys it does not swap, such as UserId, the two times, Direction and any key the caller
 * added, reach both sides unchanged. On failure it logs and calls FinalizeSession on each side
 * whose call was not yet attempted.
 */
using System;
using System.Collections.Generic;
using Jallavik.DbSync.Core;
using Jallavik.FileSync.Common;
using Microsoft.Synchronization;
using Microsoft.Synchronization.Data;
using Enum = Jallavik.DbSync.Core.Enum;

namespace Jallavik.DbSync.Framework
{
    /// <summary>
    /// Keeps the client and both server configs of the run being finalized; the dictionary belongs
    /// to the caller and is changed in place.
    /// </summary>
    internal class DBSyncSessionFinalizer
    {
        private IDBSyncTasksClient _processor;
        private SyncServerData _localServerConfig;
        private SyncServerData _remoteServerConfig;
        private Dictionary<string, object> _customStatisticsLookUp;

        internal DBSyncSessionFinalizer(IDBSyncTasksClient processor, SyncServerData localServerConfig, SyncServerData remoteServerConfig, Dictionary<string, object> customStatisticsLookUp)
        {
            _processor = processor;
            _localServerConfig = localServerConfig;
            _remoteServerConfig = remoteServerConfig;
            _customStatisticsLookUp = customStatisticsLookUp;
        }

        internal void FinalizeSession(string currentScope, DataSyncRequest request, DateTime _startTime)
        {
            bool isRemoteDBSetCompleted = false;
            bool isLocalDBSetCompleted = false;
            bool isLocalReceivingData = false;
            bool isRemoteReceivingData = false;
            try
            {
                // TryGetValue sets scopeStatistics to null when the scope is absent, discarding
                // this first instance; the null checks below then build a fresh one from only the
                // scope and both row versions.
                DataSyncStatistics scopeStatistics = new DataSyncStatistics(
                    currentScope, _localServerConfig.MinActiveRowVersion, _remoteServerConfig.MinActiveRowVersion);
                if (_processor.DataSyncStatisticsLookUp != null
                    && _processor.DataSyncStatisticsLookUp.TryGetValue(currentScope, out scopeStatistics)
                    && scopeStatistics == null)
                {
                    scopeStatistics = new DataSyncStatistics(currentScope, _localServerConfig.MinActiveRowVersion, _remoteServerConfig.MinActiveRowVersion);
                }

                if (scopeStatistics == null)
                {
                    scopeStatistics = new DataSyncStatistics(
                        currentScope, _localServerConfig.MinActiveRowVersion, _remoteServerConfig.MinActiveRowVersion);
                }

                // Upload marks the remote side as receiving, download the local side, and any
                // other direction marks both.
                if (request.Direction == Enum.Direction.UpLoad)
                {
                    isRemoteReceivingData = true;
                }
                else if (request.Direction == Enum.Direction.DownLoad)
                {
                    isLocalReceivingData = true;
                }
                else
                {
                    isLocalReceivingData = true;
                    isRemoteReceivingData = true;
                }

                // Add throws on a key that is already present, which sends control to the catch
                // path before either side is finalized.
                _customStatisticsLookUp.Add("StartVersion", _localServerConfig.MinActiveRowVersion);
                // The local side receives the download counts.
                _customStatisticsLookUp.Add("TotalRows", scopeStatistics.DownloadChangesTotal);
                _customStatisticsLookUp.Add("AppliedRows", scopeStatistics.DownloadChangesApplied);
                _customStatisticsLookUp.Add("FailedRows", scopeStatistics.DownloadChangesFailed);
                _customStatisticsLookUp.Add("ReceivingData", isLocalReceivingData);
                _customStatisticsLookUp.Add("UserId", request.UserId);
                _customStatisticsLookUp.Add("SyncProfileId", request.ProfileId);
                _customStatisticsLookUp.Add("ScopeId", _localServerConfig.ScopeId);
                _customStatisticsLookUp.Add("StartTime", _startTime);
                _customStatisticsLookUp.Add("EndTime", DateTime.UtcNow);
                // Direction is stored as its numeric enum value.
                _customStatisticsLookUp.Add("Direction", Convert.ToInt16(request.Direction));
                try
                {
                    _processor.LocalDatabaseInstance.FinalizeSession(_customStatisticsLookUp);
                }
                finally
                {
                    // The flag is set even when the local call throws, so it means attempted
                    // rather than succeeded, and the catch path does not repeat the local call.
                    isLocalDBSetCompleted = true;
                }

                // UserId, StartTime, EndTime and Direction stay for the remote call; only the
                // side-specific keys are replaced.
                _customStatisticsLookUp.Remove("StartVersion");
                _customStatisticsLookUp.Remove("TotalRows");
                _customStatisticsLookUp.Remove("AppliedRows");
                _customStatisticsLookUp.Remove("FailedRows");
                _customStatisticsLookUp.Remove("ReceivingData");
                _customStatisticsLookUp.Remove("SyncProfileId");
                _customStatisticsLookUp.Remove("ScopeId");
                _customStatisticsLookUp.Add("StartVersion", _remoteServerConfig.MinActiveRowVersion);
                _customStatisticsLookUp.Add("TotalRows", scopeStatistics.UploadChangesTotal);
                _customStatisticsLookUp.Add("AppliedRows", scopeStatistics.UploadChangesApplied);
                _customStatisticsLookUp.Add("FailedRows", scopeStatistics.UploadChangesFailed);
                _customStatisticsLookUp.Add("ReceivingData", isRemoteReceivingData);
                // The remote side always gets profile id 0.
                _customStatisticsLookUp.Add("SyncProfileId", 0);
                _customStatisticsLookUp.Add("ScopeId", _remoteServerConfig.ScopeId);
                try
                {
                    _processor.RemoteDatabaseInstance.FinalizeSession(_customStatisticsLookUp);
                }
                finally
                {
                    isRemoteDBSetCompleted = true;
                }
                _processor.Manager.WriteLine("Session finalization completed normally.");
            }
            catch (Exception ex)
            {
                // A throw before the local call leaves both flags false, so both sides are
                // finalized here, remote first, with the dictionary as far as it was filled. A
                // throw from the local call sets only the local flag, so only the remote side is
                // called here. Exceptions from these calls leave FinalizeSession.
                ex.Log(currentScope, request, _startTime);
                _processor.Manager.WriteLine("Session finalization failed with message:\n" + ex.Message);
                if (!isRemoteDBSetCompleted)
                {
                    _processor.RemoteDatabaseInstance.FinalizeSession(_customStatisticsLookUp);
                    _processor.Manager.WriteLine("_processor.RemoteDatabaseInstance.FinalizeSession(_customStatisticsLookUp) Called");
                }
                if (!isLocalDBSetCompleted)
                {
                    _processor.LocalDatabaseInstance.FinalizeSession(_customStatisticsLookUp);
                    _processor.Manager.WriteLine("_processor.LocalDatabaseInstance.FinalizeSession(_customStatisticsLookUp) Called");
                }
            }
        }
    }
}
