/*
 * Configures Sync Framework DbSyncProvider objects over SQL Server, one sync adapter per scope
 * table. The shared base class holds the session, configuration and scope metadata. It builds the
 * per-table stored-procedure commands, named sync_<table>_<action>, and it logs and resolves apply
 * conflicts. BackupRestoreSyncProvider wires these commands for a fixed table list.
 * BaseVirtualSyncScopeProvider lets subclasses generate the change-selection SQL text and replaces
 * the scope-info update with a command that only reports success. Each GetProvider must set
 * sessionData.ConnectionTimeout before building any command, because every helper copies that
 * value into CommandTimeout.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Data.SqlClient;
using System.Data.OleDb;
using Microsoft.Synchronization; 
using Microsoft.Synchronization.Data;
using Jallavik.FileSync.Common;
using Jallavik.DbSync.Core.Script.Template;
using Jallavik.DbSync.Core.Script;
using Jallavik.DbSync.Core.Enum;


namespace Jallavik.DbSync.Core.Provider
{
    [Serializable]
    internal abstract class SyncProvider
    {
        /// <summary>
        /// Shared by all subclasses. It supplies the connection string, scope name, timeout,
        /// conflict policy and instance id used below.
        /// </summary>
        protected SyncSessionData sessionData;
        protected ConfigurationData configData;
        protected string[] scopeTables;
        /// <summary>
        /// The schema of every table in the scope. GetTable and EnumerateGhostRecord search it by
        /// name.
        /// </summary>
        protected ScopeTableCollection scopeDescription;

        /// <summary>
        /// Copies the batching directory and cleanup flag from Runtime, and the transaction size
        /// and memory cache size from configuration, onto the provider. This is the last step of
        /// each GetProvider.
        /// </summary>
        protected void SetProviderDbConfigParam(DbSyncProvider provider)
        {
            provider.BatchingDirectory = Runtime.BatchingDirectory;
            provider.ApplicationTransactionSize = configData.ApplicationTransactionSize;
            provider.MemoryDataCacheSize = configData.MemoryDataCacheSize;
            provider.CleanupBatchingDirectory = Runtime.CleanupBatchingDirectory;
        }

        /// <summary>
        /// Matches names case-insensitively by lowercasing both sides and returns the first match,
        /// or null when none matches. Callers skip tables that return null.
        /// </summary>
        protected ScopeTable GetTable(string tableName)
        {
            return scopeDescription.Where<ScopeTable>(p => p.Name.ToLower() == tableName.ToLower()).FirstOrDefault<ScopeTable>();
        }

        #region sub procedure 

        /// <summary>
        /// Every primary-key column becomes a row-id column, which the adapter uses to identify
        /// rows. A table with no primary-key column gets an adapter with no row ids.
        /// </summary>
        protected DbSyncAdapter CreateSyncAdapterWithRowId(ScopeTable ti)
        {
            DbSyncAdapter adapter = new DbSyncAdapter(ti.Name);
            foreach (ScopeColumn col in ti.Columns)
                if (col.Primary)
                    adapter.RowIdColumns.Add(col.Name);
            return adapter;
        }

        /// <summary>
        /// Unlike the primary-key variant, this adds a parameter for every column of the table. It
        /// is used for the byinsert and byupdate procedures, which receive whole rows.
        /// </summary>
        protected SqlCommand CreateCommandWithAllKey(ScopeTable ti, string commandText)
        {
            SqlCommand command = new SqlCommand();
            command.CommandType = CommandType.StoredProcedure;
            command.CommandTimeout = sessionData.ConnectionTimeout;
            command.CommandText = "sync_" + ti.Name + "_" + commandText;

            SqlParameter spara;
            foreach (ScopeColumn col in ti.Columns)
            {
                spara = new SqlParameter();
                spara.ParameterName = "@" + col.Name;
                // The EkSqlDbType value is cast directly to SqlDbType. Geography and Geometry
                // columns are sent as Udt instead, with the enum name as the UDT type name.
                spara.SqlDbType = (SqlDbType)((col.Type == EkSqlDbType.Geography || col.Type == EkSqlDbType.Geometry) ? EkSqlDbType.Udt : col.Type);
                if (col.Type == EkSqlDbType.Geometry || col.Type == EkSqlDbType.Geography)
                    spara.UdtTypeName = col.Type.ToString();
                command.Parameters.Add(spara);
            }
            return command;
        }

        /// <summary>
        /// Adds one parameter per primary-key column, named @ plus the column name. It is used for
        /// bydelete and selectrow, which need only the key.
        /// </summary>
        protected SqlCommand CreateCommandWithPrimaryKey(ScopeTable ti, string commandText)
        {
            SqlCommand command = new SqlCommand();
            command.CommandType = CommandType.StoredProcedure;
            command.CommandTimeout = sessionData.ConnectionTimeout;
            command.CommandText = "sync_" + ti.Name + "_" + commandText;

            foreach (ScopeColumn col in ti.Columns)
                if (col.Primary)
                    command.Parameters.Add("@" + col.Name, col.Type);
            return command;
        }

        protected SqlCommand CreateInsertMetaCommand(ScopeTable ti)
        {
            SqlCommand command = new SqlCommand();
            command.CommandType = CommandType.StoredProcedure;
            command.CommandTimeout = sessionData.ConnectionTimeout;
            command.CommandText = "sync_" + ti.Name + "_insertmetadata";
            foreach (ScopeColumn col in ti.Columns)
                if (col.Primary)
                   command.Parameters.Add("@" + col.Name, col.Type);
            command.Parameters.Add("@sync_scope_local_id",SqlDbType.Int);
            command.Parameters.Add("@sync_row_timestamp",SqlDbType.BigInt);
            command.Parameters.Add("@sync_create_peer_key", SqlDbType.Int);
            command.Parameters.Add("@sync_create_peer_timestamp", SqlDbType.BigInt);
            command.Parameters.Add("@sync_update_peer_key", SqlDbType.Int);
            command.Parameters.Add("@sync_update_peer_timestamp", SqlDbType.BigInt);
            command.Parameters.Add("@sync_row_is_tombstone", SqlDbType.Int);
            command.Parameters.Add("@sync_check_concurrency", SqlDbType.Int);
            command.Parameters.Add("@sync_row_count", SqlDbType.Int).Direction = ParameterDirection.Output;
            return command;
        }

        /// <summary>
        /// Takes the same parameter list as the insert-metadata command but calls the
        /// _updatemetadata procedure.
        /// </summary>
        protected SqlCommand CreateUpdateMetaCommand(ScopeTable ti)
        {
            SqlCommand command = new SqlCommand();
            command.CommandType = CommandType.StoredProcedure;
            command.CommandTimeout = sessionData.ConnectionTimeout;
            command.CommandText = "sync_" + ti.Name + "_updatemetadata";
            foreach (ScopeColumn col in ti.Columns)
                if (col.Primary)
                    command.Parameters.Add("@" + col.Name, col.Type);
            command.Parameters.Add("@sync_scope_local_id", SqlDbType.Int);
            command.Parameters.Add("@sync_row_timestamp", SqlDbType.BigInt);
            command.Parameters.Add("@sync_create_peer_key", SqlDbType.Int);
            command.Parameters.Add("@sync_create_peer_timestamp", SqlDbType.BigInt);
            command.Parameters.Add("@sync_update_peer_key", SqlDbType.Int);
            command.Parameters.Add("@sync_update_peer_timestamp", SqlDbType.BigInt);
            command.Parameters.Add("@sync_row_is_tombstone", SqlDbType.Int);
            command.Parameters.Add("@sync_check_concurrency", SqlDbType.Int);
            command.Parameters.Add("@sync_row_count", SqlDbType.Int).Direction = ParameterDirection.Output;
            return command;
        }

        protected SqlCommand CreateDeleteMetaCommand(ScopeTable ti)
        {
            SqlCommand command = new SqlCommand();
            command.CommandType = CommandType.StoredProcedure;
            command.CommandTimeout = sessionData.ConnectionTimeout;
            command.CommandText = "sync_" + ti.Name + "_deletemetadata";
            foreach (ScopeColumn col in ti.Columns)
                if (col.Primary)
                    command.Parameters.Add("@" + col.Name, col.Type);

            command.Parameters.Add("@sync_check_concurrency", SqlDbType.Int);
            command.Parameters.Add("@sync_row_timestamp", SqlDbType.BigInt);
            command.Parameters.Add("@sync_row_count", SqlDbType.Int).Direction = ParameterDirection.Output;
            return command;
        }

        /// <summary>
        /// The scope name is bound here, at build time, rather than left for the framework to fill.
        /// </summary>
        protected SqlCommand SelectTableMaxTimestampsCommand(string groupName)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandTimeout = sessionData.ConnectionTimeout;
            cmd.CommandText = "sync_selectmaxtableversion";
            cmd.Parameters.Add("@sync_scope_name", SqlDbType.NVarChar, 100).Value = groupName;
            return cmd;
        }

        protected SqlCommand SelectOverlappingScopesCommand()
        {
            return new SqlCommand()
            {
                CommandType = CommandType.StoredProcedure,
                CommandText = "sync_SelectSharedScopes",
                Parameters = { { "@sync_scope_name", SqlDbType.NVarChar, 100 } }
            };
        }

        /// <summary>
        /// The WHERE clause is appended to the SelectScope template text, so that template must be
        /// a statement that can take a trailing WHERE clause.
        /// </summary>
        protected SqlCommand CreateScopeInfoForRplicaSelect()
        {
            return new SqlCommand()
            {
                CommandType = CommandType.Text,
                CommandTimeout = sessionData.ConnectionTimeout,
                CommandText = SQLTemplate.Get("SelectScope") + " where sync_scope_name = @sync_scope_name",
                Parameters = { { "@sync_scope_name", SqlDbType.NVarChar, 100 } }
            };
        }

        /// <summary>
        /// The two knowledge parameters are varbinary with a declared size of 10000.
        /// </summary>
        protected SqlCommand CreateScopeInfoForReplicaUpdate()
        {
            SqlCommand cmd = new SqlCommand();
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.CommandTimeout = sessionData.ConnectionTimeout;
            cmd.CommandText = "sync_updatescopeinfo";
            cmd.Parameters.Add("@sync_scope_knowledge", SqlDbType.VarBinary, 10000);
            cmd.Parameters.Add("@sync_scope_cleanup_knowledge", SqlDbType.VarBinary, 10000);
            cmd.Parameters.Add("@sync_scope_name", SqlDbType.NVarChar, 100);
            cmd.Parameters.Add("@sync_check_concurrency", SqlDbType.Int);
            cmd.Parameters.Add("@sync_scope_id", SqlDbType.UniqueIdentifier);
            cmd.Parameters.Add("@sync_scope_timestamp", SqlDbType.BigInt);
            cmd.Parameters.Add("@sync_row_count", SqlDbType.Int).Direction = ParameterDirection.Output;
            return cmd;
        }
        /// <summary>
        /// Performs no write. It only sets the output row count to 1, so the framework treats the
        /// scope-info update as applied.
        /// </summary>
        protected SqlCommand CreateScopeInfoForReplicaStageUpdate()
        {
            SqlCommand sqlCommand = new SqlCommand();
            sqlCommand.CommandType = CommandType.Text;
            sqlCommand.CommandTimeout = sessionData.ConnectionTimeout;
            sqlCommand.CommandText = "set @sync_row_count = 1;";
            sqlCommand.Parameters.Add("@sync_row_count", SqlDbType.Int).Direction = ParameterDirection.Output;
            return sqlCommand;
        }
        /// <summary>
        /// Builds a stored-procedure command with the session timeout and no parameters. Callers
        /// add the parameters they need.
        /// </summary>
        protected SqlCommand SqlProcCommand(string sqlText)
        {
            return new SqlCommand() { CommandType = CommandType.StoredProcedure, CommandTimeout = sessionData.ConnectionTimeout, CommandText = sqlText };
        }

        protected SqlCommand SqlTextCommand(string sqlText)
        {
            return new SqlCommand() { CommandType = CommandType.Text, CommandTimeout = sessionData.ConnectionTimeout, CommandText = sqlText };
        }
        #endregion
        #region conflict

        /// <summary>
        /// Only conflicts that carry an error message are recorded. When both local and remote
        /// changes exist, TableName ends up taken from the remote change, because it is assigned
        /// last. The row is stored under the session's instance id.
        /// </summary>
        protected void LogConflict(DbSyncConflict arg)
        {
            if (!string.IsNullOrEmpty(arg.ErrorMessage))
            {
                ConflictRow conflictRow = new ConflictRow();
                conflictRow.ErrorMessage = arg.ErrorMessage;
                conflictRow.Type = arg.Type.ToString();
                conflictRow.Stage = arg.Stage.ToString();
                if (arg.LocalChange != null)
                {
                    conflictRow.LocalChange = EnumerateGhostRecord(arg.LocalChange);
                    conflictRow.TableName = arg.LocalChange.TableName;
                }
                if (arg.RemoteChange != null)
                {
                    conflictRow.RemoteChange = EnumerateGhostRecord(arg.RemoteChange);
                    conflictRow.TableName = arg.RemoteChange.TableName;
                }
                Runtime.Conflict.Add(sessionData.InstanceId, conflictRow);
            }
        }

        /// <summary>
        /// Collects the primary-key columns and the folder-mapping column of the conflicting row as
        /// name/value strings. The table must exist in scopeDescription and must contain at least
        /// one row, since only the first row is read.
        /// </summary>
        protected List<ConflictKeyValue> EnumerateGhostRecord(DataTable table)
        {
            List<ConflictKeyValue> list = new List<ConflictKeyValue>();
            string syncFolder = Runtime.GetFolerMappingColumn(table.TableName);
            // A column is kept if it is a primary key, or if its lowercased name equals the string
            // returned for this table by Runtime.GetFolerMappingColumn.
            IEnumerable<ScopeColumn> key = scopeDescription.Where<ScopeTable>(schema => schema.Name.ToLower() == table.TableName.ToLower()).FirstOrDefault<ScopeTable>().Columns.Cast<ScopeColumn>().Where<ScopeColumn>(ci => ci.Primary || ci.Name.ToLower() == syncFolder);
            foreach (ScopeColumn col in key)
                list.Add(new ConflictKeyValue() { Key = col.Name, Value = Convert.ToString(table.Rows[0][col.Name]) });
            return list;
        }

        /// <summary>
        /// Every failed change is logged first. Only some conflict types then change e.Action; the
        /// others leave the framework's default action in place.
        /// </summary>
        protected void OnDbApplyChangeFailed(object sender, DbApplyChangeFailedEventArgs e)
        {
            LogConflict(e.Conflict);
            switch (e.Conflict.Type)
            {
                case DbConflictType.LocalUpdateRemoteUpdate:
                case DbConflictType.LocalUpdateRemoteDelete:
                case DbConflictType.LocalDeleteRemoteUpdate:
                    // Under any other policy the update/delete conflict keeps its default action.
                    if (sessionData.ConflictPolicy == ConflictPolicy.SourceWins)
                        e.Action = ApplyAction.RetryWithForceWrite; //source wins, do it
                    break; 
                case DbConflictType.LocalInsertRemoteInsert:
                case DbConflictType.LocalDeleteRemoteDelete:
                    break;
                case DbConflictType.LocalCleanedupDeleteRemoteUpdate:
                    // Unlike the cases above, this case is forced regardless of ConflictPolicy.
                    e.Action = ApplyAction.RetryWithForceWrite; //not delete, insert
                    break;
                default:
                    break;
            }
        }
        #endregion
    }

    /// <summary>
    /// Builds a provider with the full set of per-table stored procedures and a real scope-info
    /// update. The table list is set to one fixed name, so at most one adapter is created.
    /// </summary>
    internal class BackupRestoreSyncProvider : SyncProvider, ISyncProvider
    {
        public BackupRestoreSyncProvider(SyncSessionData syncSessionData, ConfigurationData syncConfigData, string[] scopeTables, ScopeTableCollection scopeDescription)
        {
            sessionData = syncSessionData;
            configData = syncConfigData;
            this.scopeTables = new string[] { "language_type" };
            this.scopeDescription = scopeDescription;
        }

        public DbSyncProvider GetProvider()
        {
            DbSyncProvider provider = new DbSyncProvider();
            SqlConnection conn = new SqlConnection(sessionData.ConnectionString);
            // The timeout floor is 36000 seconds. It is set before any command helper runs,
            // because each helper copies it into CommandTimeout.
            sessionData.ConnectionTimeout = conn.ConnectionTimeout > 36000 ? conn.ConnectionTimeout : 36000;

            provider.Connection = conn;
            provider.ScopeName = sessionData.ScopeName;

            // Tables missing from the scope description are skipped without error.
            for (int index = 0; index < scopeTables.Length; index++) // selecting specified table from scopetableCollection
            {
                ScopeTable ti = GetTable(scopeTables[index]); 
                if (ti != null)
                {//if table exists
                    // Populating the SyncAdapter
                    DbSyncAdapter adapter = CreateSyncAdapterWithRowId(ti);

                    // Declares the four standard change-enumeration parameters. The framework
                    // supplies their values at run time.
                    SqlCommand cmd1 = SqlProcCommand("sync_" + ti.Name + "_selectchanges");
                    cmd1.Parameters.Add("@sync_metadata_only", SqlDbType.Int);
                    cmd1.Parameters.Add("@sync_min_timestamp", SqlDbType.BigInt);
                    cmd1.Parameters.Add("@sync_scope_local_id", SqlDbType.Int);
                    cmd1.Parameters.Add("@sync_initialize", SqlDbType.Int);
                    adapter.SelectIncrementalChangesCommand = cmd1;

                    SqlCommand cmd2 = CreateCommandWithAllKey(ti, "byinsert");
                    // Every write procedure gets an output @sync_row_count, which the framework
                    // reads to detect whether the row was applied.
                    cmd2.Parameters.Add("@sync_row_count", SqlDbType.Int).Direction = ParameterDirection.Output;
                    adapter.InsertCommand = cmd2;

                    SqlCommand cmd3 = CreateCommandWithAllKey(ti, "byupdate");
                    cmd3.Parameters.Add("@sync_min_timestamp", SqlDbType.BigInt);
                    cmd3.Parameters.Add("@sync_force_write", SqlDbType.Int);
                    cmd3.Parameters.Add("@sync_row_count", SqlDbType.Int).Direction = ParameterDirection.Output;
                    adapter.UpdateCommand = cmd3;

                    SqlCommand cmd4 = CreateCommandWithPrimaryKey(ti, "bydelete");
                    cmd4.Parameters.Add("@sync_min_timestamp", SqlDbType.BigInt);
                    cmd4.Parameters.Add("@sync_force_write", SqlDbType.Int);
                    cmd4.Parameters.Add("@sync_row_count", SqlDbType.Int).Direction = ParameterDirection.Output;
                    adapter.DeleteCommand = cmd4;

                    SqlCommand cmd5 = CreateCommandWithPrimaryKey(ti, "selectrow");
                    cmd5.Parameters.Add("@sync_scope_local_id", SqlDbType.Int);
                    adapter.SelectRowCommand = cmd5;

                    adapter.InsertMetadataCommand = CreateInsertMetaCommand(ti);
                    adapter.UpdateMetadataCommand = CreateUpdateMetaCommand(ti);
                    adapter.DeleteMetadataCommand = CreateDeleteMetaCommand(ti);


                    SqlCommand cmd6 = SqlProcCommand("sync_" + ti.Name + "_selecttombstones");
                    // The tombstone age is computed once, when the provider is built, from the
                    // configured period and unit.
                    cmd6.Parameters.Add("@tombstone_aging_in_hours", SqlDbType.Int).Value = Runtime.TombstoneHours(configData.TombstonePeriod, configData.TombstoneUnit);
                    cmd6.Parameters.Add("@sync_scope_local_id", SqlDbType.Int);
                    adapter.SelectMetadataForCleanupCommand = cmd6;

                    provider.SyncAdapters.Add(adapter);
                }
            }

            // The procedure returns the database's current timestamp through the
            // @sync_new_timestamp output parameter.
            SqlCommand cmd7 = SqlProcCommand("sync_selectnewtimestamp");
            cmd7.Parameters.Add("@sync_new_timestamp", SqlDbType.BigInt).Direction = ParameterDirection.Output;
            provider.SelectNewTimestampCommand = cmd7;

            SqlCommand cmd8 = new SqlCommand() { CommandType = CommandType.StoredProcedure, CommandText = "Sync_SelectSharedScopes", Parameters = { { "@sync_scope_name", SqlDbType.NVarChar, 100 } } };
            provider.SelectOverlappingScopesCommand = cmd8;

            provider.SelectScopeInfoCommand = CreateScopeInfoForRplicaSelect();
            // Uses the real _updatescopeinfo procedure, so scope knowledge is persisted.
            // BaseVirtualSyncScopeProvider differs here.
            provider.UpdateScopeInfoCommand = CreateScopeInfoForReplicaUpdate();

            provider.SelectTableMaxTimestampsCommand = SelectTableMaxTimestampsCommand(sessionData.ScopeName);

            // This assignment overwrites the command set on cmd8 above, so the provider keeps the
            // helper's command.
            provider.SelectOverlappingScopesCommand = SelectOverlappingScopesCommand();


            // Conflict logging and the force-write rules in OnDbApplyChangeFailed apply to every
            // table in this provider.
            provider.ApplyChangeFailed += new EventHandler<DbApplyChangeFailedEventArgs>(OnDbApplyChangeFailed);

            SetProviderDbConfigParam(provider);

            return provider;
        }
    }

    /// <summary>
    /// Base for providers whose change selection is SQL text that a subclass generates per table.
    /// Writes, metadata and tombstone selection still go through the same stored procedures. The
    /// database version and optional site version are stored for the subclasses to use.
    /// </summary>
    internal abstract class BaseVirtualSyncScopeProvider : SyncProvider, ISyncProvider
    {        
        protected string _databaseVersion;
        protected CmsVersion? _siteVersion = null;

        protected BaseVirtualSyncScopeProvider(SyncSessionData syncSessionData, ConfigurationData syncConfigData, string[] scopeTables, ScopeTableCollection scopeDescription, string dbVersion, CmsVersion? siteVersion)
        {
            sessionData = syncSessionData;
            configData = syncConfigData;
            this.scopeTables = scopeTables;
            this.scopeDescription = scopeDescription;
            _databaseVersion = dbVersion;
            _siteVersion = siteVersion;
        }

        /// <summary>
        /// Declares the same four change-enumeration parameters as the stored-procedure variant, so
        /// the generated SQL must refer to them by these names.
        /// </summary>
        protected virtual SqlCommand CreateSqlCommand(ScopeTable ti)
        {
            string sqlText = string.Empty;         
            SqlCommand cmd = new SqlCommand();
            cmd.CommandType = CommandType.Text;
            cmd.CommandTimeout = sessionData.ConnectionTimeout;
            cmd.Parameters.Add("@sync_metadata_only", SqlDbType.Int);
            cmd.Parameters.Add("@sync_min_timestamp", SqlDbType.BigInt);
            cmd.Parameters.Add("@sync_scope_local_id", SqlDbType.Int);
            cmd.Parameters.Add("@sync_initialize", SqlDbType.Int);
         
            FilterScript fs = new FilterScript(ti);  
            
            // The FilterScript is built from the table and passed to the subclass, which returns
            // the full query text.
            sqlText = GenerateSQLQueryForTable(ti, fs);

            // Null or empty text from the subclass raises SyncCommandTextInvalidException.
            // Building the provider then stops at that table.
            if (!string.IsNullOrEmpty(sqlText))
            {
                cmd.CommandText = sqlText;          
                ConsoleWriter.WriteLine("dbsync", string.Format("The command text for Table '{0}' is {1}", ti.Name, sqlText), 2, 51);
            }         
            else            
                throw new SyncCommandTextInvalidException("SQLCommand.CommandText cannot be NULL or EMPTY");
            
            return cmd;
        }

        protected abstract string GenerateSQLQueryForTable(ScopeTable ti, FilterScript script);

        public virtual DbSyncProvider GetProvider()
        {
            DbSyncProvider provider = new DbSyncProvider();
            SqlConnection conn = new SqlConnection(sessionData.ConnectionString);
            sessionData.ConnectionTimeout = conn.ConnectionTimeout > 36000 ? conn.ConnectionTimeout : 36000;

            provider.Connection = conn;
            provider.ScopeName = sessionData.ScopeName;

            for (int index = 0; index < scopeTables.Length; index++) // selecting specified table from scopetableCollection
            {
                ScopeTable ti = GetTable(scopeTables[index]);
                if (ti != null)
                {//if table exists
                    // Populating the SyncAdapter
                    DbSyncAdapter adapter = CreateSyncAdapterWithRowId(ti);

                    // This is the one per-table difference from BackupRestoreSyncProvider: changes
                    // are read with generated text instead of the _selectchanges procedure.
                    adapter.SelectIncrementalChangesCommand = CreateSqlCommand(ti);

                    SqlCommand cmd2 = CreateCommandWithAllKey(ti, "byinsert");
                    cmd2.Parameters.Add("@sync_row_count", SqlDbType.Int).Direction = ParameterDirection.Output;
                    adapter.InsertCommand = cmd2;

                    SqlCommand cmd3 = CreateCommandWithAllKey(ti, "byupdate");
                    cmd3.Parameters.Add("@sync_min_timestamp", SqlDbType.BigInt);
                    cmd3.Parameters.Add("@sync_force_write", SqlDbType.Int);
                    cmd3.Parameters.Add("@sync_row_count", SqlDbType.Int).Direction = ParameterDirection.Output;
                    adapter.UpdateCommand = cmd3;

                    SqlCommand cmd4 = CreateCommandWithPrimaryKey(ti, "bydelete");
                    cmd4.Parameters.Add("@sync_min_timestamp", SqlDbType.BigInt);
                    cmd4.Parameters.Add("@sync_force_write", SqlDbType.Int);
                    cmd4.Parameters.Add("@sync_row_count", SqlDbType.Int).Direction = ParameterDirection.Output;
                    adapter.DeleteCommand = cmd4;

                    SqlCommand cmd5 = CreateCommandWithPrimaryKey(ti, "selectrow");
                    cmd5.Parameters.Add("@sync_scope_local_id", SqlDbType.Int);
                    adapter.SelectRowCommand = cmd5;

                    adapter.InsertMetadataCommand = CreateInsertMetaCommand(ti);
                    adapter.UpdateMetadataCommand = CreateUpdateMetaCommand(ti);
                    adapter.DeleteMetadataCommand = CreateDeleteMetaCommand(ti);

                    SqlCommand cmd6 = SqlProcCommand("sync_" + ti.Name + "_selecttombstones");
                    cmd6.Parameters.Add("@tombstone_aging_in_hours", SqlDbType.Int).Value = Runtime.TombstoneHours(configData.TombstonePeriod, configData.TombstoneUnit);
                    cmd6.Parameters.Add("@sync_scope_local_id", SqlDbType.Int);
                    adapter.SelectMetadataForCleanupCommand = cmd6;

                    provider.SyncAdapters.Add(adapter);
                }
            }

            SqlCommand cmd7 = SqlProcCommand("sync_selectnewtimestamp");
            cmd7.Parameters.Add("@sync_new_timestamp", SqlDbType.BigInt).Direction = ParameterDirection.Output;
            provider.SelectNewTimestampCommand = cmd7;

            SqlCommand cmd8 = new SqlCommand() { CommandType = CommandType.StoredProcedure, CommandText = "Sync_SelectSharedScopes", Parameters = { { "@sync_scope_name", SqlDbType.NVarChar, 100 } } };
            provider.SelectOverlappingScopesCommand = cmd8;

            provider.SelectScopeInfoCommand = CreateScopeInfoForRplicaSelect();

            // Scope knowledge is never written. The command only reports one affected row, so the
            // framework considers the update successful.
            SqlCommand updateScopeStageInfoCmd = SqlTextCommand("set @sync_row_count = 1");
            updateScopeStageInfoCmd.Parameters.Add("@sync_row_count", SqlDbType.Int).Direction = ParameterDirection.Output;
            provider.UpdateScopeInfoCommand = updateScopeStageInfoCmd;

            provider.SelectTableMaxTimestampsCommand = SelectTableMaxTimestampsCommand(sessionData.ScopeName);

            // Replaces cmd8 as the provider's overlapping-scopes command.
            provider.SelectOverlappingScopesCommand = SelectOverlappingScopesCommand();

            provider.ApplyChangeFailed += new EventHandler<DbApplyChangeFailedEventArgs>(OnDbApplyChangeFailed);

            // Applied last, after all adapters and commands are attached.
            SetProviderDbConfigParam(provider);

            return provider;
        }
    }
}
