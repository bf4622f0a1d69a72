/*
 * Builds a DbSyncProvider that serves a preview of the content table through stored procedures.
 * The constructor fixes the scope to the content table, and GetProvider opens no connection itself
 * but creates one from the session's connection string. For each table it finds, it wires one sync
 * adapter whose change, write, row and metadata commands call procedures named after the table. It
 * then adds the provider-wide timestamp, scope-info, overlapping-scope and max-timestamp commands.
 */
namespace Jallavik.DbSync.Core.Provider
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using Microsoft.Synchronization.Data;

    [Serializable]
    internal class PreviewProvider : SyncProvider, ISyncProvider
    {
        /// <summary>
        /// Fills the inherited session, configuration and scope fields directly; no database or
        /// site version is taken, unlike the virtual scope providers.
        /// </summary>
        public PreviewProvider(SyncSessionData syncSessionData, ConfigurationData syncConfigData, string[] scopeTables, ScopeTableCollection scopeDescription)
        {
            this.sessionData = syncSessionData;
            this.configData = syncConfigData;
            // The scopeTables argument is ignored.
            this.scopeTables = new string[]{"content"};
            this.scopeDescription = scopeDescription;
        }

        /// <summary>
        /// Gets the database synchronization provider.
        /// </summary>
        /// <returns>A database provider</returns>
        public DbSyncProvider GetProvider()
        {
            var newProvider = new DbSyncProvider();


            //==================================
            // Server connection.
            //==================================

            var serverConnection = new SqlConnection(this.sessionData.ConnectionString);

            // Lower bound for the session timeout; a larger connection-string timeout replaces it.
            int connectionTimeout = 36000;

            // With the default connection timeout of 15 the session gets 36000; a connection
            // string setting 40000 would keep 40000.
            this.sessionData.ConnectionTimeout = serverConnection.ConnectionTimeout > connectionTimeout ? serverConnection.ConnectionTimeout : connectionTimeout;

            newProvider.Connection = serverConnection;
            newProvider.ScopeName = this.sessionData.ScopeName;

            // Since only "content" is in scopeTables, this loop runs once; a null result from
            // GetTable skips the table and adds no adapter.
            for (int i = 0; i < this.scopeTables.Length; i++)
            {
                var tableInfo = this.GetTable(this.scopeTables[i]);

                if (tableInfo != null)
                {


                    var syncAdapter = this.CreateSyncAdapterWithRowId(tableInfo);

                    //------------------------------------------------------
                    // Select incremental inserts command.
                    //------------------------------------------------------
                    SqlCommand insertsCommand = this.SqlProcCommand("sync_" + tableInfo.Name + "_selectpreview");
                    // Changes come from sync_<table>_selectpreview rather than the selectchanges
                    // procedure FullSyncProvider uses; the four sync parameters are declared
                    // without values.
                    insertsCommand.Parameters.Add("@sync_metadata_only", SqlDbType.Int);
                    insertsCommand.Parameters.Add("@sync_min_timestamp", SqlDbType.BigInt);
                    insertsCommand.Parameters.Add("@sync_scope_local_id", SqlDbType.Int);
                    insertsCommand.Parameters.Add("@sync_initialize", SqlDbType.Int);
                    syncAdapter.SelectIncrementalChangesCommand = insertsCommand;



                    // Insert, update and delete each report @sync_row_count as an output
                    // parameter; update and delete also take @sync_min_timestamp and
                    // @sync_force_write.
                    SqlCommand insertCommand = this.CreateCommandWithAllKey(tableInfo, "byinsert");
                    insertCommand.Parameters.Add("@sync_row_count", SqlDbType.Int).Direction = ParameterDirection.Output;
                    syncAdapter.InsertCommand = insertCommand;



                    SqlCommand updatesCommand = this.CreateCommandWithAllKey(tableInfo, "byupdate");
                    updatesCommand.Parameters.Add("@sync_min_timestamp", SqlDbType.BigInt);
                    updatesCommand.Parameters.Add("@sync_force_write", SqlDbType.Int);
                    updatesCommand.Parameters.Add("@sync_row_count", SqlDbType.Int).Direction = ParameterDirection.Output;
                    syncAdapter.UpdateCommand = updatesCommand;



                    // Deletes are keyed on the primary key only, while insert and update carry
                    // every column.
                    SqlCommand deletesCommand = this.CreateCommandWithPrimaryKey(tableInfo, "bydelete");
                    deletesCommand.Parameters.Add("@sync_min_timestamp", SqlDbType.BigInt);
                    deletesCommand.Parameters.Add("@sync_force_write", SqlDbType.Int);
                    deletesCommand.Parameters.Add("@sync_row_count", SqlDbType.Int).Direction = ParameterDirection.Output;
                    syncAdapter.DeleteCommand = deletesCommand;



                    // The single-row lookup is keyed on the primary key and scoped by the local
                    // scope id.
                    SqlCommand selectRowCommand = this.CreateCommandWithPrimaryKey(tableInfo, "selectrow");
                    selectRowCommand.Parameters.Add("@sync_scope_local_id", SqlDbType.Int);
                    syncAdapter.SelectRowCommand = selectRowCommand;



                    // Metadata insert, update and delete commands come from the shared helpers in
                    // the base class.
                    syncAdapter.InsertMetadataCommand = this.CreateInsertMetaCommand(tableInfo);
                    syncAdapter.UpdateMetadataCommand = this.CreateUpdateMetaCommand(tableInfo);
                    syncAdapter.DeleteMetadataCommand = this.CreateDeleteMetaCommand(tableInfo);
                    // The procedure name comes from tableInfo.Name, like the other commands for
                    // this table.
                    SqlCommand selectMetaCommand = this.SqlProcCommand("sync_" + tableInfo.Name + "_selecttombstones");
                    // Tombstone age in hours is computed once from the configured period and unit
                    // and fixed on the command; the local scope id stays unset.
                    selectMetaCommand.Parameters.Add("@tombstone_aging_in_hours", SqlDbType.Int).Value = Runtime.TombstoneHours(this.configData.TombstonePeriod, this.configData.TombstoneUnit);
                    selectMetaCommand.Parameters.Add("@sync_scope_local_id", SqlDbType.Int);
                    syncAdapter.SelectMetadataForCleanupCommand = selectMetaCommand;
                    // The adapter is added only after all of its commands are assigned.
                    newProvider.SyncAdapters.Add(syncAdapter);

                }
            }



            //=======================================
            // new timestamp command
            //=======================================
            SqlCommand newTimestampCommand = this.SqlProcCommand("sync_selectnewtimestamp");
            // The procedure hands back the new timestamp through this output parameter.
            newTimestampCommand.Parameters.Add("@sync_new_timestamp", SqlDbType.BigInt).Direction = ParameterDirection.Output;

            newProvider.SelectNewTimestampCommand = newTimestampCommand;



            // Load server scope property.
            SqlCommand selectScopeInfoCommand = this.CreateScopeInfoForRplicaSelect();
            // Scope info is read through the replica-select command built by the base class.
            newProvider.SelectScopeInfoCommand = selectScopeInfoCommand;

            // Load overlapping scope command.
            SqlCommand overlappingScopesCommand = new SqlCommand();
            // Calls a stored procedure by name, taking the scope name as an NVarChar of up to 100
            // characters.
            overlappingScopesCommand.CommandType = CommandType.StoredProcedure;
            overlappingScopesCommand.CommandText = "Sync_SelectSharedScopes";
            overlappingScopesCommand.Parameters.Add("@sync_scope_name", SqlDbType.NVarChar, 100);
            newProvider.SelectOverlappingScopesCommand = overlappingScopesCommand;




            //==================================================
            // For optimizing the sync.
            //==================================================

            // Select Server Scope for optimizing.
            selectScopeInfoCommand = this.CreateScopeInfoForRplicaSelect();
            newProvider.SelectScopeInfoCommand = selectScopeInfoCommand;

            // Select Max Timestamps For Content for optimizing.
            SqlCommand selectTableMaxTimestampsCommand = this.SelectTableMaxTimestampsCommand(this.sessionData.ScopeName);
            // Max timestamps are selected for the session's scope name.
            newProvider.SelectTableMaxTimestampsCommand = selectTableMaxTimestampsCommand;


            SqlCommand selectOverlappingScopesCommand = this.SelectOverlappingScopesCommand();
            newProvider.SelectOverlappingScopesCommand = selectOverlappingScopesCommand;
            // The SqlConnection created above is neither opened nor disposed here; it stays with
            // the returned provider.
            return newProvider;
        }
    }
}
