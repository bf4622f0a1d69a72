/*
 * Serves one database of a sync session. Its identity, versions, scope tables and settings are
 * read lazily into _serverData and kept there. The scope's column description comes from the
 * schema stored for the scope, or else from INFORMATION_SCHEMA, and is cached in
 * _scopeDescription. SetupProvider and SetupBulkInsertProvider replace Request before building a
 * provider, so later calls work on that session. ApplyScope runs provisioning scripts and clears
 * the cached server data, so the next ServerData read queries the database again. FinalizeSession
 * releases whatever providers the setup calls created.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using Microsoft.Synchronization.Data;

using Jallavik.DbSync.Core.Enum;
using Jallavik.DbSync.Core.Provider;
using Jallavik.DbSync.Core.Script;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// One database's side of a sync session: what the database says about itself, its scope's
    /// tables and their description, the provider the scope needs, the provisioning scripts, and
    /// the backup, restore and consistency jobs.
    /// </summary>
    public class DataSyncProvider
    {
        /// <summary>
        /// Passed to the provider factory in SetupProvider; it is never replaced after
        /// construction.
        /// </summary>
        private readonly DataSyncRequest _syncRequest;
        /// <summary>
        /// Null means "not read yet": ServerData fills it on first use, and ApplyScope resets it to
        /// null so provisioning results are read back.
        /// </summary>
        private SyncServerData _serverData;
        private ScopeTableCollection _scopeDescription;
        /// <summary>
        /// Both providers are kept only so FinalizeSession can release them; each setup call
        /// overwrites the previous reference.
        /// </summary>
        private RelationalSyncProvider _provider;
        private BulkInsertProvider _bulkInsertProvider;

        public DataSyncProvider(SyncSessionData sessionData, DataSyncRequest syncRequest)
        {
            this.Request = sessionData;
            this._syncRequest = syncRequest;
        }

        /// <summary>The session this provider serves.</summary>
        public SyncSessionData Request { get; private set; }

        /// <summary>What the database says about itself; read once, on first use.</summary>
        public SyncServerData ServerData
        {
            // GetServerInfo also assigns _serverData itself, so the assignment here stores the
            // same object it already set.
            get { return _serverData ?? (_serverData = GetServerInfo()); }
        }

        /// <summary>The tables of the scope, as the database records them.</summary>
        public string[] ScopeTables
        {
            // A null table list comes back as an empty array, so callers can enumerate without a
            // null check.
            get { return ServerData.ScopeTable ?? new string[0]; }
        }

        /// <summary>
        /// The columns of the scope's tables: the schema the database keeps for the scope, else
        /// read from the tables themselves.
        /// </summary>
        public ScopeTableCollection ScopeDescription
        {
            get
            {
                // The description is computed once and then reused; only UpdateScopeTable replaces
                // it afterwards.
                if (_scopeDescription == null)
                {
                    string schema = null;
                    try
                    {
                        // A null scope name is sent as an empty string.
                        schema = Convert.ToString(ExecuteScalar(NavigationScript.SelectSyncSchema, new SqlParameter("@scopename", Request.ScopeName ?? string.Empty)));
                    }
                    catch (SqlException)
                    {
                        // A database not yet provisioned has no scope_info table.
                    }
                    _scopeDescription = Serializer.Deserialize<ScopeTableCollection>(schema);
                    // When the stored schema yields no tables, the description is read from the
                    // live tables. ScopeTables goes through ServerData, which is safe during
                    // GetServerInfo because that method sets _serverData before it reads
                    // ScopeDescription.
                    if (_scopeDescription.Count == 0)
                        _scopeDescription = ReadScopeDescription(ScopeTables);
                }
                return _scopeDescription;
            }
        }

        /// <summary>The Sync Framework provider for the session's scope.</summary>
        public object SetupProvider(SyncSessionData sessionData)
        {
            this.Request = sessionData;
            // The factory picks the provider kind from sessionData.SyncScopeProvider, and this
            // object is handed over so the provider can use its connection and description.
            ISyncProvider syncProvider = SyncProviderFactory.CreateSyncProvider(sessionData.SyncScopeProvider, this, _syncRequest);
            _provider = syncProvider.GetProvider();
            return _provider;
        }

        /// <summary>The bulk copy provider for the session's table and batch.</summary>
        public object SetupBulkInsertProvider(SyncSessionData sessionData)
        {
            this.Request = sessionData;
            // Reading ServerData and ScopeDescription here may trigger their first database
            // queries.
            _bulkInsertProvider = new BulkInsertFullSyncProvider(sessionData, ServerData.ConfigData, ScopeTables, ScopeDescription).GetProvider();
            return _bulkInsertProvider;
        }

        /// <summary>
        /// Runs the database's end-point information query: the first row gives the versions,
        /// scope, server index and settings by column name, a second result set the scope's tables.
        /// </summary>
        public SyncServerData GetServerInfo()
        {
            SyncServerData data = new SyncServerData();
            data.ScopeName = Request.ScopeName;
            data.ProductVersion = Runtime.ReleaseVersion();
            // Fills the object from the query's first row and, if present, its second result set.
            // It then derives NeedsScope and attaches the scope description.
            using (SqlConnection conn = new SqlConnection(Request.ConnectionString))
            using (SqlCommand cmd = new SqlCommand(NavigationScript.ServerInfoSql, conn))
            {
                // A null scope name is sent as an empty string.
                cmd.Parameters.AddWithValue("@sync_scope_name", Request.ScopeName ?? string.Empty);
                conn.Open();
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.Read())
                    {
                        // Every non-NULL column of the first row is matched by name in
                        // SetServerValue. NULL columns are skipped, so the constructor defaults
                        // stay in place, for example an empty ScopeId.
                        for (int i = 0; i < reader.FieldCount; i++)
                        {
                            if (!reader.IsDBNull(i))
                                SetServerValue(data, reader.GetName(i), reader.GetValue(i));
                        }
                    }
                    // The table list is optional; without a second result set, ScopeTable keeps
                    // the constructor's empty array.
                    if (reader.NextResult())
                    {
                        List<string> tables = new List<string>();
                        while (reader.Read())
                            tables.Add(reader.GetString(0));
                        data.ScopeTable = tables.ToArray();
                    }
                }
            }
            // A scope id that was missing or NULL leaves Guid.Empty, which marks the database as
            // still needing its scope provisioned.
            data.NeedsScope = data.ScopeId == Guid.Empty;
            // Must be set before the next line: ScopeDescription may read ScopeTables, which goes
            // through ServerData. Left null, that read would call GetServerInfo again.
            _serverData = data;
            data.ScopeDescription = ScopeDescription;
            return data;
        }

        private static void SetServerValue(SyncServerData data, string name, object value)
        {
            // Column names match case-insensitively, for example "ScopeId" and "scopeid" both set
            // ScopeId. Columns not listed here are ignored.
            switch (name.ToLowerInvariant())
            {
                case "databaseversion": data.DatabaseVersion = Convert.ToString(value); break;
                case "cmsversion": data.CMSVersion = Convert.ToString(value); break;
                // A direct cast, so the column must come back as a uniqueidentifier or the cast
                // throws.
                case "scopeid": data.ScopeId = (Guid)value; break;
                case "databaseguid": data.DatabaseGuid = (Guid)value; break;
                case "serverindex": data.ServerIndex = Convert.ToInt32(value); break;
                case "maxindex": data.MaxIndex = Convert.ToInt32(value); break;
                case "batchsize": data.BatchSize = Convert.ToInt32(value); break;
                case "minactiverowversion": data.MinActiveRowVersion = Convert.ToInt64(value); break;
                case "isolationenabled": data.IsolationEnabled = Convert.ToBoolean(value); break;
                case "hasaccess": data.HasAccess = Convert.ToBoolean(value); break;
                case "tombstoneperiod": data.ConfigData.TombstonePeriod = Convert.ToInt32(value); break;
                // The stored integer is cast straight to the enum with no range check.
                case "tombstoneunit": data.ConfigData.TombstoneUnit = (TombstoneUnit)Convert.ToInt32(value); break;
                case "memorydatacachesize": data.ConfigData.MemoryDataCacheSize = Convert.ToUInt32(value); break;
                case "applicationtransactionsize": data.ConfigData.ApplicationTransactionSize = Convert.ToUInt32(value); break;
            }
        }

        /// <summary>
        /// Runs the provisioning scripts asked for, each split into its batches, in the order given.
        /// </summary>
        public void ApplyScope(ScriptType[] scopeScript, bool isParallelSyncScope)
        {
            // Outside a parallel scope, the session's scope name is replaced by the full-sync name
            // for the local site version. The change stays on Request for later calls.
            if (!isParallelSyncScope)
                Request.ScopeName = SyncScopeHandler.GetScopeNameForProvider(SyncScopeProvider.FullSync, Request.LocalSiteVersion);
            // Maps part names to script text. Every part named by ScriptParts must be a key here,
            // or the indexer throws KeyNotFoundException.
            Dictionary<string, string> parts = new ScriptEngine(Request, ScopeDescription).GetScript();
            foreach (ScriptType type in scopeScript)
            {
                foreach (string part in ScriptParts(type))
                    ExecuteBatches(parts[part]);
            }
            // Provisioning changes the scope id and tables, so the cached server data is dropped
            // and read again on next use.
            _serverData = null;
        }

        /// <summary>
        /// Maps each requested script kind to the script parts it runs, in order. Recovery runs
        /// four parts: Table, Logic, Audit, then HandleExisting. A kind not listed runs nothing.
        /// </summary>
        private static string[] ScriptParts(ScriptType type)
        {
            switch (type)
            {
                case ScriptType.CreateSyncScopeTables: return new[] { "Scope" };
                case ScriptType.CreateSyncTrackingTables: return new[] { "Table" };
                case ScriptType.CreateSyncStoredProcs: return new[] { "Logic" };
                case ScriptType.CreateSyncBaseTableTriggers: return new[] { "Audit" };
                case ScriptType.PopulateSyncTrackingTables: return new[] { "HandleExisting" };
                case ScriptType.Recovery: return new[] { "Table", "Logic", "Audit", "HandleExisting" };
                case ScriptType.Truncate: return new[] { "Truncate" };
                case ScriptType.TruncateTracking: return new[] { "TruncateTracking" };
                case ScriptType.DeleteSchedulerRows: return new[] { "DeleteSchedulerRows" };
                default: return new string[0];
            }
        }

        /// <summary>Records the scope's tables and their description in the database.</summary>
        public void UpdateScopeTable(string scopeName, string[] scopeTable)
        {
            // The description is read from the tables as they are now, not from the stored schema,
            // and is then saved as the new stored schema.
            ScopeTableCollection description = ReadScopeDescription(scopeTable);
            ExecuteNonQuery(NavigationScript.UpdateSyncSchema,
                new SqlParameter("@scope_description", Serializer.Serialize(description)),
                new SqlParameter("@scope_name", scopeName));
            // Both caches are updated in place, so the stored schema is not queried again. Reading
            // ServerData here may still run GetServerInfo if nothing was cached.
            _scopeDescription = description;
            ServerData.ScopeTable = scopeTable;
        }

        /// <summary>Writes this server's index and the highest index of the sync group.</summary>
        public void UpdateServerId(int serverIndex, int maxIndex, bool resetMaxEntries)
        {
            using (SqlConnection conn = new SqlConnection(Request.ConnectionString))
            using (SqlCommand cmd = new SqlCommand("sync_updateserverid", conn) { CommandType = CommandType.StoredProcedure })
            {
                cmd.Parameters.Add("@server_index", SqlDbType.Int).Value = serverIndex;
                cmd.Parameters.Add("@max_index", SqlDbType.Int).Value = maxIndex;
                cmd.Parameters.Add("@reset_max_entries", SqlDbType.Bit).Value = resetMaxEntries;
                conn.Open();
                cmd.ExecuteNonQuery();
            }
            // If the server data was never read, nothing is patched; the next read fetches the new
            // values from the database.
            if (_serverData != null)
            {
                _serverData.ServerIndex = serverIndex;
                _serverData.MaxIndex = maxIndex;
            }
        }

        /// <summary>The number of rows of each scope table: one row per table.</summary>
        public DataSet GetRowCount()
        {
            DataTable table = new DataTable("RowCount");
            table.Columns.Add("TableName", typeof(string));
            table.Columns.Add("RowCount", typeof(long));
            using (SqlConnection conn = new SqlConnection(Request.ConnectionString))
            {
                conn.Open();
                foreach (string name in ScopeTables)
                {
                    // Each name is bracket-quoted with ] doubled, so a table named a]b becomes
                    // [a]]b]. count_big returns a bigint, matching the long column.
                    using (SqlCommand cmd = new SqlCommand("select count_big(*) from " + QuoteName(name), conn))
                    {
                        table.Rows.Add(name, Convert.ToInt64(cmd.ExecuteScalar()));
                    }
                }
            }
            DataSet set = new DataSet();
            set.Tables.Add(table);
            return set;
        }

        /// <summary>The conflicts logged for the session, handed out once.</summary>
        public ConflictRowList GetConflictRows(Guid scopeId)
        {
            return Runtime.Conflict.Get(scopeId);
        }

        /// <summary>
        /// Data consistency check: marks each conflicting row's tracking record as changed, so the
        /// next sync sends the row again. Returns the number of tracking records marked.
        /// </summary>
        public long RunDCC(ConflictRowList rows)
        {
            // For each conflict row, the tracking rows matching its primary key get
            // local_update_peer_key set to 0. The return value is the sum of rows affected.
            long updated = 0;
            if (rows == null)
                return updated;
            using (SqlConnection conn = new SqlConnection(Request.ConnectionString))
            {
                conn.Open();
                foreach (ConflictRow row in rows)
                {
                    ScopeTable table = ScopeDescription.FirstOrDefault(t => string.Equals(t.Name, row.TableName, StringComparison.OrdinalIgnoreCase));
                    // Key values come from the local change when present, otherwise from the
                    // remote change.
                    List<ConflictKeyValue> keys = row.LocalChange ?? row.RemoteChange;
                    // Rows whose table is not in the scope description, or that carry no key
                    // values, are skipped.
                    if (table == null || keys == null)
                        continue;
                    using (SqlCommand cmd = new SqlCommand { Connection = conn })
                    {
                        StringBuilder where = new StringBuilder();
                        // Only primary key columns with a matching key value (case-insensitive) go
                        // into the filter; key columns without a value are left out.
                        foreach (ScopeColumn column in table.Columns.Where(c => c.Primary))
                        {
                            ConflictKeyValue key = keys.FirstOrDefault(k => string.Equals(k.Key, column.Name, StringComparison.OrdinalIgnoreCase));
                            if (key == null)
                                continue;
                            // Names follow the parameter count, so each is unique within the
                            // command. For keys Id=5 and Lang=en on table Content the text becomes
                            // update [Content_tracking] set local_update_peer_key=0 where [Id]=@p0
                            // and [Lang]=@p1.
                            string parameter = "@p" + cmd.Parameters.Count;
                            where.Append(where.Length == 0 ? " where " : " and ").Append(QuoteName(column.Name)).Append("=").Append(parameter);
                            cmd.Parameters.AddWithValue(parameter, (object)key.Value ?? DBNull.Value);
                        }
                        // With no usable key value there is no filter, so the row is skipped
                        // instead of updating the whole tracking table.
                        if (where.Length == 0)
                            continue;
                        cmd.CommandText = "update " + QuoteName(table.Name + "_tracking") + " set local_update_peer_key=0" + where;
                        updated += cmd.ExecuteNonQuery();
                    }
                }
            }
            return updated;
        }

        /// <summary>Backs the database up to a file in the work folder, named after the database.</summary>
        public void Backup()
        {
            SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder(Request.ConnectionString);
            string database = builder.InitialCatalog;
            // The database name is escaped for brackets, and the file path and backup label for
            // quoted strings, before they fill the script's format slots.
            ExecuteBatches(string.Format(NavigationScript.BackupDatabase, database.Replace("]", "]]"), BackupFile(database).Replace("'", "''"), (database + " sync backup").Replace("'", "''")));
        }

        /// <summary>
        /// Restores the database from the file Backup wrote, onto the data and log files it has now.
        /// </summary>
        public void Restore()
        {
            SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder(Request.ConnectionString);
            string database = builder.InitialCatalog;
            // Slots 0 and 1 hold the data file's logical and physical names, slots 2 and 3 the log
            // file's. The offset is type times 2, so a log row (type 1) lands at 2. A later file
            // of the same type overwrites an earlier one, and a missing type leaves its slots
            // null.
            string[] files = new string[4];
            using (SqlConnection conn = new SqlConnection(Request.ConnectionString))
            using (SqlCommand cmd = new SqlCommand("select type, name, physical_name from sys.database_files where type in (0,1) order by type", conn))
            {
                conn.Open();
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        int offset = Convert.ToInt32(reader.GetValue(0)) * 2;
                        files[offset] = reader.GetString(1).Replace("'", "''");
                        files[offset + 1] = reader.GetString(2).Replace("'", "''");
                    }
                }
            }
            // The restore runs from master, since SQL Server cannot restore a database that the
            // restoring connection is using. The database name was captured before this change.
            builder.InitialCatalog = "master";
            ExecuteBatches(string.Format(NavigationScript.RestoreDatabase, database.Replace("]", "]]"), BackupFile(database).Replace("'", "''"), files[0], files[1], files[2], files[3]), builder.ConnectionString);
        }

        private static string BackupFile(string database)
        {
            // Backup and Restore use the same path, Runtime.WorkLocation plus the database name
            // and ".bak", so a restore reads the last backup of that name.
            return System.IO.Path.Combine(Runtime.WorkLocation, database + ".bak");
        }

        /// <summary>
        /// Ends the session: releases the providers' connections. Called with null when the
        /// session ended without the normal call.
        /// </summary>
        public void FinalizeSession(Dictionary<string, object> param)
        {
            // The Sync Framework provider is disposed whole. The bulk copy provider only has its
            // connection disposed, and its reference is cleared only when that connection was set.
            if (_provider != null)
            {
                _provider.Dispose();
                _provider = null;
            }
            if (_bulkInsertProvider != null && _bulkInsertProvider.Connection != null)
            {
                _bulkInsertProvider.Connection.Dispose();
                _bulkInsertProvider = null;
            }
        }

        /// <summary>The columns of the named tables, with their primary key, read from the database.</summary>
        private ScopeTableCollection ReadScopeDescription(string[] tables)
        {
            ScopeTableCollection description = new ScopeTableCollection();
            // Null or no table names give an empty collection without opening a connection.
            if (tables == null || tables.Length == 0)
                return description;
            // One row per column in ordinal order. The length is 0 where the type has no character
            // length, and the last column is 1 when the column belongs to a PRIMARY KEY
            // constraint.
            const string sql = "select c.COLUMN_NAME, c.DATA_TYPE, isnull(c.CHARACTER_MAXIMUM_LENGTH, 0), " +
                "case when k.COLUMN_NAME is null then 0 else 1 end " +
                "from INFORMATION_SCHEMA.COLUMNS c left join (select u.TABLE_NAME, u.COLUMN_NAME from INFORMATION_SCHEMA.KEY_COLUMN_USAGE u " +
                "join INFORMATION_SCHEMA.TABLE_CONSTRAINTS tc on tc.CONSTRAINT_NAME = u.CONSTRAINT_NAME and tc.CONSTRAINT_TYPE = 'PRIMARY KEY') k " +
                "on k.TABLE_NAME = c.TABLE_NAME and k.COLUMN_NAME = c.COLUMN_NAME where c.TABLE_NAME = @table_name order by c.ORDINAL_POSITION";
            using (SqlConnection conn = new SqlConnection(Request.ConnectionString))
            {
                conn.Open();
                foreach (string name in tables)
                {
                    // A named table that does not exist returns no rows but is still added, with
                    // no columns.
                    ScopeTable table = new ScopeTable { Name = name };
                    using (SqlCommand cmd = new SqlCommand(sql, conn))
                    {
                        cmd.Parameters.AddWithValue("@table_name", name);
                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                table.Columns.Add(new ScopeColumn
                                {
                                    Name = reader.GetString(0),
                                    Type = Runtime.GetType(reader.GetString(1)),
                                    Length = Convert.ToInt32(reader.GetValue(2)),
                                    Primary = Runtime.CheckInternalKey(name, reader.GetString(0), Convert.ToInt32(reader.GetValue(3)) == 1)
                                });
                            }
                        }
                    }
                    description.Add(table);
                }
            }
            return description;
        }

        private static string QuoteName(string name)
        {
            // Doubling ] keeps the name inside one bracketed identifier.
            return "[" + name.Replace("]", "]]") + "]";
        }

        private object ExecuteScalar(string sql, params SqlParameter[] parameters)
        {
            // Each call opens and closes its own connection.
            using (SqlConnection conn = new SqlConnection(Request.ConnectionString))
            using (SqlCommand cmd = new SqlCommand(sql, conn))
            {
                cmd.Parameters.AddRange(parameters);
                conn.Open();
                return cmd.ExecuteScalar();
            }
        }

        private void ExecuteNonQuery(string sql, params SqlParameter[] parameters)
        {
            using (SqlConnection conn = new SqlConnection(Request.ConnectionString))
            using (SqlCommand cmd = new SqlCommand(sql, conn))
            {
                cmd.Parameters.AddRange(parameters);
                conn.Open();
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>Runs a script batch by batch (batches end at lines starting with GO).</summary>
        private void ExecuteBatches(string script, string connectionString = null)
        {
            // Restore passes a connection string pointing at master; every other caller uses the
            // session's connection.
            using (SqlConnection conn = new SqlConnection(connectionString ?? Request.ConnectionString))
            {
                conn.Open();
                // All batches share one open connection, so settings made by one batch carry into
                // the next. Batches that are only whitespace are skipped.
                foreach (string batch in Runtime.RegEx.Split(script))
                {
                    if (batch.Trim().Length == 0)
                        continue;
                    // A CommandTimeout of 0 lets a batch run without a time limit, which long
                    // backups and restores can need.
                    using (SqlCommand cmd = new SqlCommand(batch, conn) { CommandTimeout = 0 })
                        cmd.ExecuteNonQuery();
                }
            }
        }
    }
}
