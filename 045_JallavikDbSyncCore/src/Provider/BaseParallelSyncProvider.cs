/*
 * Builds a Sync Framework DbSyncProvider for one sync scope, where each subclass supplies only the
 * SQL text of the per-table incremental-change query. GetProvider creates the SqlConnection from
 * the session's connection string and sets the scope name. It then calls ConfigureScopeTables,
 * which creates one DbSyncAdapter per listed table and fills it with stored-procedure commands for
 * change selection, row writes, metadata and tombstone cleanup. Scope-level commands for
 * timestamps, scope info and shared scopes follow. The sessionData, configData, scopeTables and
 * scopeDescription values stored by the constructor are read by every later step. If the subclass
 * returns an empty query, getIncrementalChangesCommand throws and no provider is returned.
 */
using System;
using System.Data;
using System.Data.SqlClient;

using Microsoft.Synchronization.Data;

using Jallavik.DbSync.Core.Script;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core.Provider
{
    /// <summary>
    /// Abstract base whose subclasses differ only in how GenerateSQLQueryForTable turns their
    /// optional scope filters into SQL.
    /// </summary>
    internal abstract class BaseParallelSyncProvider : SyncProvider, ISyncProvider
    {
        #region members

        /// <summary>
        /// Database Version
        /// </summary>
        protected String _databaseVersion;

        /// <summary>
        /// Site Version
        /// </summary>
        protected CmsVersion? _siteVersion = null;

        #endregion members

        /// <summary>
        /// Only stores its arguments and validates none of them. The two version values are kept so
        /// that subclass constructors, which run after this one, can pass them to their query
        /// builders.
        /// </summary>
        protected BaseParallelSyncProvider(SyncSessionData syncSessionData,
                                           ConfigurationData syncConfigData,
                                           string[] scopeTables,
                                           ScopeTableCollection scopeDescription,
                                           String dbVersion,
                                           CmsVersion? siteVersion)
        {
            this.sessionData = syncSessionData;
            this.configData = syncConfigData;
            this.scopeTables = scopeTables;
            this.scopeDescription = scopeDescription;
            _databaseVersion = dbVersion;
            _siteVersion = siteVersion;
        }

        #region Methods

        /// <summary>
        /// Each call builds a new provider with its own connection and adapters, so nothing is
        /// shared between calls.
        /// </summary>
        public DbSyncProvider GetProvider()
        {
            DebugWriter.MarkMethodEntry("dbsync");

            DbSyncProvider localProvider = new DbSyncProvider();

            SqlConnection localConnection = new SqlConnection(this.sessionData.ConnectionString);
            // Sets a floor of 36000 seconds on the session timeout: a connection-string timeout of
            // 15 gives 36000, and one of 40000 stays 40000. This must run before
            // ConfigureScopeTables, because getIncrementalChangesCommand reads
            // sessionData.ConnectionTimeout to set each query's CommandTimeout.
            sessionData.ConnectionTimeout = (localConnection.ConnectionTimeout > 36000) ? localConnection.ConnectionTimeout : 36000;

            localProvider.Connection = localConnection;
            localProvider.ScopeName = this.sessionData.ScopeName;

            DebugWriter.WriteLine("dbsync", "The sessionData is: " + StateExtractor.GetPropertyValues(sessionData, 1000, 2), 2);

            // Configure the DbSyncAdapters with custom commands that include filter logic
            DebugWriter.WriteLine("dbsync", "******************** Table Configuration Started ********************", 1);
            // Adds one adapter per table it can find to localProvider.SyncAdapters. It can throw
            // SyncCommandTextInvalidException, which ends GetProvider before any scope-level
            // command is set.
            ConfigureScopeTables(localProvider);
            DebugWriter.WriteLine("dbsync", "******************** Table Configuration Completed ********************", 1);

            // Creating Select New Time Stamp command.
            SqlCommand newtimeStampCmd = null;
            // The returned command gets a BigInt output parameter, @sync_new_timestamp, through
            // which the new timestamp comes back to the provider.
            newtimeStampCmd = SqlProcCommand("sync_selectnewtimestamp");
            SqlParameter selectNewTimeStamp = newtimeStampCmd.Parameters.Add("@sync_new_timestamp", SqlDbType.BigInt);
            selectNewTimeStamp.Direction = ParameterDirection.Output;
            localProvider.SelectNewTimestampCommand = newtimeStampCmd;
            DebugWriter.WriteLine("dbsync", String.Format("SelectNewTimestampCommand={0}", localProvider.SelectNewTimestampCommand.CommandText), 4);

            // Creating Select Overlapping Scope command.
            var overlappingScopesCmd = new SqlCommand();
            overlappingScopesCmd.CommandType = CommandType.StoredProcedure;
            overlappingScopesCmd.CommandText = "Sync_SelectSharedScopes";
            // The scope name parameter is declared as NVarChar(100) and is given no value here.
            overlappingScopesCmd.Parameters.Add("@sync_scope_name", SqlDbType.NVarChar, 100);
            localProvider.SelectOverlappingScopesCommand = overlappingScopesCmd;
            DebugWriter.WriteLine("dbsync", String.Format("SelectOverlappingScopesCommand={0}", localProvider.SelectOverlappingScopesCommand.CommandText), 4);

            localProvider.SelectScopeInfoCommand = this.CreateScopeInfoForRplicaSelect();
            DebugWriter.WriteLine("dbsync", String.Format("SelectScopeInfoCommand={0}", localProvider.SelectScopeInfoCommand.CommandText), 4);

            localProvider.UpdateScopeInfoCommand = this.CreateScopeInfoForReplicaUpdate();
            DebugWriter.WriteLine("dbsync", String.Format("UpdateScopeInfoCommand={0}", localProvider.UpdateScopeInfoCommand.CommandText), 4);

            // This command is built for the session's scope name, the same name assigned to
            // localProvider.ScopeName above.
            localProvider.SelectTableMaxTimestampsCommand = this.SelectTableMaxTimestampsCommand(this.sessionData.ScopeName);
            DebugWriter.WriteLine("dbsync", String.Format("SelectTableMaxTimestampsCommand={0}", localProvider.SelectTableMaxTimestampsCommand.CommandText), 4);

            localProvider.SelectOverlappingScopesCommand = this.SelectOverlappingScopesCommand();
            DebugWriter.WriteLine("dbsync", String.Format("SelectOverlappingScopesCommand={0}", localProvider.SelectOverlappingScopesCommand.CommandText), 4);

            // Subscribe for apply change failed events
            localProvider.ApplyChangeFailed += this.OnDbApplyChangeFailed;

            // Runs last, after every adapter and command has been attached to the provider.
            SetProviderDbConfigParam(localProvider);

            return localProvider;
        }

        /// <summary>
        /// Finds each of scopeTables in scopeDescription by name, so the two need not share an
        /// order.
        /// </summary>
        private void ConfigureScopeTables(DbSyncProvider provider)
        {
            // Adapters are added in the order of scopeTables, not the order of scopeDescription.
            for (Int32 i = 0; i < this.scopeTables.Length; i++)
            {
                string tableName = this.scopeTables[i];
                var tableInfo = this.GetTable(tableName);

                // A table name with no match in scopeDescription is logged and skipped without an
                // exception, so the provider simply has no adapter for it.
                if (tableInfo == null)
                {
                    DebugWriter.WriteLine("dbsync", String.Format("tableInfo is NULL for '{0}'.", tableName), 1);
                    continue;
                }

                //// Configure the DbSyncAdapter for this table

                DebugWriter.WriteLine("dbsync", String.Format("******************** Configuration for Table '{0}' ********************", tableName), 4);

                // when we are running sync through bundle, we will need to include rowId as bundle doesn't uses scopechangetables and we need this to record bundle entries in chanegtracking table
                var adapter = CreateSyncAdapterWithRowId(tableInfo);

                // Creating Incremental Sync select adapter
                SqlCommand incrementalSelectCommand = this.getIncrementalChangesCommand(tableInfo);
                // getIncrementalChangesCommand throws when the subclass produces no query text,
                // which stops the loop for every remaining table.
                adapter.SelectIncrementalChangesCommand = incrementalSelectCommand;
                DebugWriter.WriteLine("dbsync", String.Format("SelectIncrementalChangesCommand={0}", adapter.SelectIncrementalChangesCommand.CommandText), 4);

                // Creating insert command
                SqlCommand insertCommand = CreateCommandWithAllKey(tableInfo, "byinsert");
                // The insert command gets only the output row count. The update and delete
                // commands below also take @sync_min_timestamp and @sync_force_write as inputs,
                // and none of these values are set here.
                SqlParameter insertOutParam = insertCommand.Parameters.Add("@sync_row_count", SqlDbType.Int);
                insertOutParam.Direction = ParameterDirection.Output;
                adapter.InsertCommand = insertCommand;
                DebugWriter.WriteLine("dbsync", String.Format("InsertCommand={0}", adapter.InsertCommand.CommandText), 4);

                // Creating update command
                SqlCommand updateCommand = CreateCommandWithAllKey(tableInfo, "byupdate");
                updateCommand.Parameters.Add("@sync_min_timestamp", SqlDbType.BigInt);
                updateCommand.Parameters.Add("@sync_force_write", SqlDbType.Int);
                SqlParameter updateOutParam = updateCommand.Parameters.Add("@sync_row_count", SqlDbType.Int);
                updateOutParam.Direction = ParameterDirection.Output;
                adapter.UpdateCommand = updateCommand;
                DebugWriter.WriteLine("dbsync", String.Format("UpdateCommand={0}", adapter.UpdateCommand.CommandText), 4);

                // Creating delete command
                SqlCommand deleteCommand = CreateCommandWithPrimaryKey(tableInfo, "bydelete");
                deleteCommand.Parameters.Add("@sync_min_timestamp", SqlDbType.BigInt);
                deleteCommand.Parameters.Add("@sync_force_write", SqlDbType.Int);
                SqlParameter deleteOutParam = deleteCommand.Parameters.Add("@sync_row_count", SqlDbType.Int);
                deleteOutParam.Direction = ParameterDirection.Output;
                adapter.DeleteCommand = deleteCommand;
                DebugWriter.WriteLine("dbsync", String.Format("DeleteCommand={0}", adapter.DeleteCommand.CommandText), 4);

                // Creating select row command
                SqlCommand selectRowCommand = CreateCommandWithPrimaryKey(tableInfo, "selectrow");
                // Left unset here, like @sync_scope_local_id on the tombstone command below.
                selectRowCommand.Parameters.Add("@sync_scope_local_id", SqlDbType.Int);
                adapter.SelectRowCommand = selectRowCommand;
                DebugWriter.WriteLine("dbsync", String.Format("SelectRowCommand={0}", adapter.SelectRowCommand.CommandText), 4);

                // Creating insert metadata command
                adapter.InsertMetadataCommand = this.CreateInsertMetaCommand(tableInfo);
                DebugWriter.WriteLine("dbsync", String.Format("InsertMetadataCommand={0}", adapter.InsertMetadataCommand.CommandText), 4);

                // Creating update metadata command
                adapter.UpdateMetadataCommand = this.CreateUpdateMetaCommand(tableInfo);
                DebugWriter.WriteLine("dbsync", String.Format("UpdateMetadataCommand={0}", adapter.UpdateMetadataCommand.CommandText), 4);

                // Creating delete metadata command
                adapter.DeleteMetadataCommand = this.CreateDeleteMetaCommand(tableInfo);
                DebugWriter.WriteLine("dbsync", String.Format("DeleteMetadataCommand={0}", adapter.DeleteMetadataCommand.CommandText), 4);

                // Creating select metadata cleanup command
                SqlCommand tombstoneCommand = this.SqlProcCommand("sync_" + tableInfo.Name + "_selecttombstones");
                SqlParameter selectTombstonesLifetimeParameter = tombstoneCommand.Parameters.Add("@tombstone_aging_in_hours", SqlDbType.Int);
                // Times are configured in hours
                selectTombstonesLifetimeParameter.Value = Runtime.TombstoneHours(this.configData.TombstonePeriod, this.configData.TombstoneUnit);
                tombstoneCommand.Parameters.Add("@sync_scope_local_id", SqlDbType.Int);
                adapter.SelectMetadataForCleanupCommand = tombstoneCommand;
                DebugWriter.WriteLine("dbsync", String.Format("SelectMetadataForCleanupCommand={0}", adapter.SelectMetadataForCleanupCommand.CommandText), 4);

                // The adapter is registered only after all of its commands are set, so a partly
                // built adapter never reaches the provider.
                provider.SyncAdapters.Add(adapter);
            }
        }

        /// <summary>
        /// Builds a plain text command, since SqlCommand defaults to CommandType.Text and no type
        /// is set here. The four sync parameters are declared without values, and the SQL itself
        /// comes from the subclass.
        /// </summary>
        protected virtual SqlCommand getIncrementalChangesCommand(ScopeTable tableInfo)
        {
            String query = String.Empty;

            var incrementalVCommand = new SqlCommand();
            // Applies the same 36000-second floor as GetProvider, and also falls back to 36000
            // when sessionData is null.
            incrementalVCommand.CommandTimeout = (sessionData != null && sessionData.ConnectionTimeout > 36000) ?  sessionData.ConnectionTimeout : 36000;
            incrementalVCommand.Parameters.Add("@sync_metadata_only", SqlDbType.Int);
            incrementalVCommand.Parameters.Add("@sync_min_timestamp", SqlDbType.BigInt);
            incrementalVCommand.Parameters.Add("@sync_scope_local_id", SqlDbType.Int);
            incrementalVCommand.Parameters.Add("@sync_initialize", SqlDbType.Int);

            // The FilterScript is built from the table info and handed to the subclass, which
            // reads its ActualQuery.
            FilterScript script = new FilterScript(tableInfo);

            query = GenerateSQLQueryForTable(tableInfo, script);

            // Several subclasses return String.Empty when their id filter list is empty, so an
            // empty filter ends here in SyncCommandTextInvalidException.
            if (!String.IsNullOrEmpty(query))
            {
                incrementalVCommand.CommandText = query;
                ConsoleWriter.WriteLine("dbsync", String.Format("The command text for Table '{0}' is {1}", tableInfo.Name, query), 2);
            }
            else
            {
                throw new SyncCommandTextInvalidException("SQLCommand.CommandText cannot be NULL or EMPTY");
            }

            return incrementalVCommand;
        }

        /// <summary>
        /// Must return non-empty SQL for table ti; a null or empty result makes
        /// getIncrementalChangesCommand throw.
        /// </summary>
        protected abstract String GenerateSQLQueryForTable(ScopeTable ti, FilterScript script);
    }

    #endregion methods
}
