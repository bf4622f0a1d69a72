/*
 * Declares the contracts shared by the sync code: a two-value direction enum, a client interface
 * exposing settable local and remote position strings, a manager, a statistics lookup and both
 * database instances, and a disposable database interface covering providers, scopes, conflicts,
 * server data, backup and session steps.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

using Microsoft.Synchronization;

namespace Jallavik.DbSync.Framework
{
    public enum BulkInsertDirection
    {
        Upload,
        Download
    }

    public interface IDBSyncTasksClient
    {
        string LocalPosition { get; set; }

        string RemotePosition { get; set; }

        DataSyncManager Manager { get; }

        Dictionary<string, Jallavik.DbSync.Core.DataSyncStatistics> DataSyncStatisticsLookUp { get; }

        LocalDatabase LocalDatabaseInstance { get; }

        ISyncDatabase RemoteDatabaseInstance { get; }
    }

    public interface ISyncDatabase : IDisposable
    {
        object GetSyncProvider(bool isPreviewSync);

        void ApplyScope(Jallavik.DbSync.Core.Enum.ScriptType[] scopeScript);

        /// <summary>
        /// Returns object, so callers must cast the result to the provider type they expect.
        /// </summary>
        object GetBulkInsertProvider(string syncTable, int index);

        Jallavik.DbSync.Core.ConflictRowList GetConflictRows(Guid scopeId);

        Jallavik.DbSync.Core.SyncServerData GetServerInfo();

        void Backup();

        void Restore();

        void UpdateServerId(int serverIndex, int maxIndex, bool resetMaxEntries);

        long RunDcc(Jallavik.DbSync.Core.ConflictRowList rows);

        void FinalizeSession(Dictionary<string, object> param);

        void UpdateScopeTable(string scopeName, string[] scopeTable);

        DataSet GetRowCount();

    }
}
