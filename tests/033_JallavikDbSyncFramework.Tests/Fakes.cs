/*
 * Test doubles for a database sync. RecordingDatabase keeps the session rows and server-index
 * updates it is asked to write and throws NotSupportedException from every other member.
 * TasksClient is the sync run given to the session finalizer and the server-index updater: it
 * pairs a real LocalDatabase built from the request with a RecordingDatabase as the remote side,
 * and exposes the recorder through Remote so tests can read it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;

namespace Jallavik.DbSync.Framework.Tests
{
    /// <summary>A database side that records what the sync asks of it.</summary>
    internal class RecordingDatabase : ISyncDatabase
    {
        /// <summary>
        /// Each entry is a copy taken at call time, so later changes the caller makes to its
        /// dictionary do not alter what was recorded.
        /// </summary>
        public readonly List<Dictionary<string, object>> FinalizedSessions = new List<Dictionary<string, object>>();
        /// <summary>
        /// Each call is stored as {serverIndex, maxIndex, reset as 1 or 0}; e.g. (2, 2, true) is
        /// stored as {2, 2, 1}.
        /// </summary>
        public readonly List<int[]> ServerIds = new List<int[]>();

        public void FinalizeSession(Dictionary<string, object> param)
        {
            FinalizedSessions.Add(param == null ? null : new Dictionary<string, object>(param));
        }

        public void UpdateServerId(int serverIndex, int maxIndex, bool resetMaxEntries)
        {
            // Adds under a lock on the list, so calls from several threads at once do not
            // interleave their adds.
            lock (ServerIds)
                ServerIds.Add(new[] { serverIndex, maxIndex, resetMaxEntries ? 1 : 0 });
        }

        /// <summary>
        /// A test that reaches any of these members fails with NotSupportedException.
        /// </summary>
        public object GetSyncProvider(bool isPreviewSync) { throw new NotSupportedException(); }
        public void ApplyScope(ScriptType[] scopeScript) { throw new NotSupportedException(); }
        public object GetBulkInsertProvider(string syncTable, int index) { throw new NotSupportedException(); }
        public ConflictRowList GetConflictRows(Guid scopeId) { throw new NotSupportedException(); }
        public SyncServerData GetServerInfo() { throw new NotSupportedException(); }
        public void Backup() { throw new NotSupportedException(); }
        public void Restore() { throw new NotSupportedException(); }
        public long RunDcc(ConflictRowList rows) { throw new NotSupportedException(); }
        public void UpdateScopeTable(string scopeName, string[] scopeTable) { throw new NotSupportedException(); }
        public DataSet GetRowCount() { throw new NotSupportedException(); }
        public void Dispose() { }
    }

    /// <summary>The sync run the session finalizer and the server index updater read from.</summary>
    internal class TasksClient : IDBSyncTasksClient
    {
        public TasksClient(DataSyncRequest request)
        {
            Manager = new DataSyncManager();
            DataSyncStatisticsLookUp = new Dictionary<string, DataSyncStatistics>();
            LocalDatabaseInstance = new LocalDatabase(request);
            Remote = new RecordingDatabase();
        }

        public RecordingDatabase Remote { get; private set; }
        public string LocalPosition { get; set; }
        public string RemotePosition { get; set; }
        public DataSyncManager Manager { get; private set; }
        public Dictionary<string, DataSyncStatistics> DataSyncStatisticsLookUp { get; private set; }
        public LocalDatabase LocalDatabaseInstance { get; private set; }
        /// <summary>
        /// Returns the same recorder as Remote, so what the sync writes through the interface can
        /// be read back through the typed property.
        /// </summary>
        public ISyncDatabase RemoteDatabaseInstance { get { return Remote; } }
    }
}
