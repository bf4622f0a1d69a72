/*
 * Builds a Sync Framework DbSyncProvider whose change enumeration is limited to one domain. The
 * constructor takes the domain id from the first "folderids" scope filter. GetProvider attaches a
 * SqlConnection, one DbSyncAdapter for each scope table that GetTable resolves, and the
 * scope-level timestamp, scope-info and overlap commands. Each adapter's incremental-change query
 * comes from SqlMultiSiteFolderCommand. For known table names it appends a folder filter to the
 * FilterScript query; for other names it falls back to the table's sync_<name>_selectchanges
 * procedure. GetProvider raises sessionData.ConnectionTimeout before building adapters, because
 * SqlMultiSiteFolderCommand reads that value as the command timeout.
 */
using System;
using System.Data;
using System.Data.SqlClient;

using Microsoft.Synchronization.Data;

using Jallavik.DbSync.Core.Script;

namespace Jallavik.DbSync.Core.Provider
{
    internal class DomainSyncProvider : SyncProvider, ISyncProvider
    {
        private long domainId;

        /// <summary>
        /// Stores the session, configuration and scope arguments in inherited members that
        /// GetProvider and the inherited command helpers read later; no database work happens here.
        /// </summary>
        public DomainSyncProvider(SyncSessionData syncSessionData, ConfigurationData syncConfigData, string[] scopeTables, ScopeTableCollection scopeDescription)
        {
            sessionData = syncSessionData;
            configData = syncConfigData;
            this.scopeTables = scopeTables;
            this.scopeDescription = scopeDescription;

            System.Collections.Generic.List<string> fileIds = null;
            // Only the first entry of the "folderids" list is used; the null and Count checks keep
            // fileIds[0] from throwing when the key maps to a null or empty list.
            if (syncSessionData.OptionalScopeFilters.TryGetValue("folderids", out fileIds) && fileIds != null && fileIds.Count > 0)
            {
                // TryParse writes 0 on failure, so an entry such as "abc" leaves domainId at 0
                // without an error, while "42" sets it to 42.
                long.TryParse(fileIds[0], out domainId);
            }
        }

        /// <summary>
        /// Returns a DbSyncProvider for
        ///	synchronizing the tables of the selected site.
        /// </summary>
        /// <returns></returns>
        public DbSyncProvider GetProvider()
        {
            // setup the provider we pass back to sync framework
            DbSyncProvider serverProvider = new DbSyncProvider();

            // setup the connection
            SqlConnection serverConn = new SqlConnection(sessionData.ConnectionString);
            // Called with the domain id and the provider's connection string before any adapter or
            // command is built.
            Runtime.SelectFolder(sessionData.ConnectionString, domainId, true);

            // Keeps the larger of the connection's timeout and 36000 seconds; with the SqlClient
            // default of 15 this yields 36000. SqlMultiSiteFolderCommand copies this value into
            // each text change query's CommandTimeout, so it must be set before the adapter loop
            // below.
            sessionData.ConnectionTimeout = serverConn.ConnectionTimeout > 36000 ? serverConn.ConnectionTimeout : 36000;

            serverProvider.Connection = serverConn;

            // set scope name
            serverProvider.ScopeName = sessionData.ScopeName;

            // create sync adapteres and assign to provider
            // for each table in the scope
            for (int i = 0; i < scopeTables.Length; i++)
            {
                // Tables that GetTable cannot resolve are skipped without an adapter.
                ScopeTable ti = GetTable(scopeTables[i]);
                if (ti != null)
                {
                    // create sync adapter for given table
                    DbSyncAdapter syncAdapter = CreateSyncAdapterWithRowId(ti);

                    // SELECT_INCREMENTAL_CHANGES		
                    syncAdapter.SelectIncrementalChangesCommand
                        = SqlMultiSiteFolderCommand(ti);

                    // INSERT COMMAND
                    SqlCommand insertCmd = CreateCommandWithAllKey(ti, "byinsert");
                    // Sync Framework reads the affected-row count back from @sync_row_count, which
                    // is why its Direction is set to Output rather than left as input.
                    insertCmd.Parameters.Add("@sync_row_count", SqlDbType.Int).Direction =
                        ParameterDirection.Output;
                    syncAdapter.InsertCommand = insertCmd;

                    // UPDATE COMMAND
                    SqlCommand updateCmd = CreateCommandWithAllKey(ti, "byupdate");
                    // Update and delete also take @sync_min_timestamp and @sync_force_write, which
                    // the framework fills by name from its session values; the insert command gets
                    // only the row count.
                    updateCmd.Parameters.Add("@sync_min_timestamp", SqlDbType.BigInt);
                    updateCmd.Parameters.Add("@sync_force_write", SqlDbType.Int);
                    updateCmd.Parameters.Add("@sync_row_count", SqlDbType.Int).Direction =
                        ParameterDirection.Output;
                    syncAdapter.UpdateCommand = updateCmd;

                    // DELETE COMMAND
                    SqlCommand deleteCmd = CreateCommandWithPrimaryKey(ti, "bydelete");
                    // Delete and select-row commands are keyed with CreateCommandWithPrimaryKey,
                    // while insert and update use CreateCommandWithAllKey; the delete gets the
                    // same timestamp, force-write and row-count parameters as the update.
                    deleteCmd.Parameters.Add("@sync_min_timestamp", SqlDbType.BigInt);
                    deleteCmd.Parameters.Add("@sync_force_write", SqlDbType.Int);
                    deleteCmd.Parameters.Add("@sync_row_count", SqlDbType.Int).Direction =
                        ParameterDirection.Output;
                    syncAdapter.DeleteCommand = deleteCmd;

                    // SELECT_ROW
                    SqlCommand selectRowCmd = CreateCommandWithPrimaryKey(ti, "selectrow");
                    // @sync_scope_local_id is added for the single-row lookup and has no value
                    // here; the framework supplies it by name.
                    selectRowCmd.Parameters.Add("@sync_scope_local_id", SqlDbType.Int);
                    syncAdapter.SelectRowCommand = selectRowCmd;

                    // METADATA COMMANDS
                    syncAdapter.InsertMetadataCommand = CreateInsertMetaCommand(ti);
                    syncAdapter.UpdateMetadataCommand = CreateUpdateMetaCommand(ti);
                    syncAdapter.DeleteMetadataCommand = CreateDeleteMetaCommand(ti);
                    // Tombstone cleanup uses the per-table procedure
                    // sync_<table>_selecttombstones, built from ti.Name in its original casing.
                    SqlCommand selectTombCmd = SqlProcCommand("sync_" +
                        ti.Name + "_selecttombstones");

                    // The aging value is computed once per table from the configured tombstone
                    // period and unit through Runtime.TombstoneHours and stored as a fixed
                    // parameter value, so later configuration changes do not reach an already
                    // built provider.
                    selectTombCmd.Parameters.Add("@tombstone_aging_in_hours",
                        SqlDbType.Int).Value =
                        Runtime.TombstoneHours(configData.TombstonePeriod, configData.TombstoneUnit);
                    selectTombCmd.Parameters.Add("@sync_scope_local_id", SqlDbType.Int);
                    syncAdapter.SelectMetadataForCleanupCommand = selectTombCmd;

                    // add command to sync adapter list for provider				
                    serverProvider.SyncAdapters.Add(syncAdapter);
                }
            }     // end for loop for each table in scope

            // Select_new_timestamp command
            SqlCommand selectTstampCmd = SqlProcCommand("sync_selectnewtimestamp");
            // One scope-wide procedure returns the new timestamp through an output BigInt; it is
            // set once after the loop and serves every adapter.
            selectTstampCmd.Parameters.Add("@sync_new_timestamp", SqlDbType.BigInt).Direction =
                ParameterDirection.Output;
            serverProvider.SelectNewTimestampCommand = selectTstampCmd;

            // Select overlapping scopes
            SqlCommand selOverlapScopeCmd = new SqlCommand();
            selOverlapScopeCmd.CommandType = CommandType.StoredProcedure;
            selOverlapScopeCmd.CommandText = "Sync_SelectSharedScopes";
            selOverlapScopeCmd.Parameters.Add("@sync_scope_name", SqlDbType.NVarChar, 100);

            serverProvider.SelectOverlappingScopesCommand = selOverlapScopeCmd;

            // Scope-info select and update and the per-table max-timestamp command come from
            // inherited helpers; the max-timestamp command is built for sessionData.ScopeName, the
            // same name given to the provider above.
            serverProvider.SelectScopeInfoCommand = CreateScopeInfoForRplicaSelect();
            serverProvider.UpdateScopeInfoCommand = CreateScopeInfoForReplicaUpdate();
            serverProvider.SelectTableMaxTimestampsCommand =
                SelectTableMaxTimestampsCommand(sessionData.ScopeName);

            serverProvider.SelectOverlappingScopesCommand = SelectOverlappingScopesCommand();

            // Failures raised while applying changes are routed to the inherited
            // OnDbApplyChangeFailed handler.
            serverProvider.ApplyChangeFailed +=
                new EventHandler<DbApplyChangeFailedEventArgs>(OnDbApplyChangeFailed);

            // Called last, once every adapter and scope-level command has been assigned to
            // serverProvider.
            SetProviderDbConfigParam(serverProvider);
            return serverProvider;
        }

        private SqlCommand SqlMultiSiteFolderCommand(ScopeTable ti)
        {
            string cmdQuery = string.Empty;
            SqlCommand cmd = new SqlCommand();
            cmd.CommandType = CommandType.Text;
            // This timeout only survives on the text-query path, because the fallback branch
            // replaces cmd with a new command.
            cmd.CommandTimeout = sessionData.ConnectionTimeout;
            // ToLower lets mixed-case names match the lower-case labels; the fallback procedure
            // name still uses ti.Name unchanged.
            string tableName = ti.Name.ToLower();
            switch(tableName)
            {
                // Folder tables expose folder_id on alias t, so they join syncfolder directly on
                // t.folder_id; every appended clause relies on ActualQuery already defining the
                // aliases t and c that it references.
                case "content_folder_tbl":
                case "folder_to_template_tbl":
                case "library_folder_tbl":
                    {
                        var script = new FilterScript(ti);
                        // The folder filter covers only the part before script.Union; the
                        // tombstone part after it is whatever FilterScript builds and gets no join
                        // here.
                        cmdQuery = script.ActualQuery + @"  join syncfolder f on f.folder_id=t.folder_id 
                        where t.sync_row_timestamp > @sync_min_timestamp
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                // These tables are filtered through c.folder_id instead of t.folder_id.
                case "content":
                case "content_edit":
                case "save_tbl":
                case "content_history":
                case "nav_tbl":
                case "nav_stage_tbl":
                case "approval_tbl":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  join syncfolder f on f.folder_id=c.folder_id 
                        where t.sync_row_timestamp > @sync_min_timestamp
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                // save_meta_tbl is filtered indirectly: a derived table of save_tbl rows in synced
                // folders supplies the save_id values that c.save_id must match.
                case "save_meta_tbl":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  join (select save_id from save_tbl s join syncfolder f on s.folder_id=f.folder_id ) t2 on (c.save_id=t2.save_id)
                        where t.sync_row_timestamp > @sync_min_timestamp
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                // Asset rows qualify when a content row in a synced folder points to them;
                // assetdatatable matches on c.id and assetrevisiontable on c.assetid.
                case "assetdatatable":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  join (select asset_id from content c2 join syncfolder f on f.folder_id=c2.folder_id )t2 on c.id=t2.asset_id
                                where t.sync_row_timestamp > @sync_min_timestamp
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                case "assetrevisiontable":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  join (select asset_id from content c2 join syncfolder f on f.folder_id=c2.folder_id)t2 on c.assetid=t2.asset_id
                                where t.sync_row_timestamp > @sync_min_timestamp
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                // content_meta_tbl, approval_status_tbl, xml_index and edit_meta_tbl share this
                // filter: match content on both content_id and content_language, then require that
                // content's folder_id to be in syncfolder.
                case "content_meta_tbl":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  join content c2 on (c2.content_id=t.content_id and c2.content_language=t.content_language)  
                                join syncfolder f on f.folder_id=c2.folder_id 
                               where  t.sync_row_timestamp > @sync_min_timestamp
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                case "approval_status_tbl":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  join content c2 on (c2.content_id=t.content_id and c2.content_language=t.content_language) 
                                join syncfolder f on f.folder_id=c2.folder_id 
                                where  t.sync_row_timestamp > @sync_min_timestamp
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                // Navigation-link rows follow the folder of their nav_tbl row, joined on nav_id.
                case "nav_to_content_tbl":
                case "nav_to_content_stage_tbl":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  join nav_tbl n on (n.nav_id=t.nav_id) 
                                join syncfolder f on n.folder_id=f.folder_id 
                                where t.sync_row_timestamp > @sync_min_timestamp
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                case "xml_index":
                case "edit_meta_tbl":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  join content c2 on (c2.content_id=t.content_id and c2.content_language=t.content_language) 
                                join syncfolder f on f.folder_id=c2.folder_id 
                                where t.sync_row_timestamp > @sync_min_timestamp
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                // History metadata follows the folder recorded on its content_history row, joined
                // on history_id.
                case "history_meta_tbl":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  join content_history h on (h.history_id=t.history_id) 
                                join syncfolder f on f.folder_id=h.folder_id 
                                where t.sync_row_timestamp > @sync_min_timestamp
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                // Library items are filtered on parent_id rather than folder_id.
                case "library":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  join syncfolder f on f.folder_id=c.parent_id 
                                where t.sync_row_timestamp > @sync_min_timestamp
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                // Tasks qualify when their content_id and content_language pair belongs to content
                // in a synced folder.
                case "tasks":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  join (select content_id,content_language from content c2 join  syncfolder f on (c2.folder_id =f.folder_id ))t4
                                on c.content_id=t4.content_id and c.content_language=t4.content_language
                                where t.sync_row_timestamp > @sync_min_timestamp
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                // Two levels of indirection: task_history keeps only task_ids of tasks whose
                // content pair is in a synced folder.
                case "task_history":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  join (select task_id from tasks t2 join (select content_id,content_language from content c2 join  syncfolder f on (c2.folder_id =f.folder_id ))t4
                                on t2.content_id=t4.content_id and t2.content_language=t4.content_language )t3 on (c.task_id=t3.task_id)
                                where t.sync_row_timestamp > @sync_min_timestamp
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                case "menu_tbl":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  join syncfolder f on f.folder_id=c.folder_id where t.sync_row_timestamp > @sync_min_timestamp
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                // Two filters apply together: the menu itself must be in a synced folder (t2), and
                // the item row must appear in t3. In t3, rows with item_type above 2 pass without
                // a folder test. An item_type 1 row needs a content item in a synced folder, and
                // an item_type 2 row needs a library item whose parent_id is synced; both are
                // matched by id and language. So an item_type 1 row on a synced menu whose content
                // sits in an unsynced folder is left out.
                case "menu_to_item_tbl":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  join (select mnu_id from menu_tbl m join syncfolder f on f.folder_id=m.folder_id)t2 on c.mnu_id=t2.mnu_id  
                        join(
                        select mnu_id,item_id,item_type from menu_to_item_tbl where item_type>2
                        union  select mnu_id,item_id,item_type from menu_to_item_tbl m2 join content c2 on (m2.item_id=c2.content_id and m2.content_language=c2.content_language)
                        join syncfolder s2 on c2.folder_id=s2.folder_id where m2.item_type=1 
                        union  select mnu_id,item_id,item_type from menu_to_item_tbl m2 join library l2 on (m2.item_id=l2.lib_id and m2.content_language=l2.content_language)
                        join syncfolder s2 on l2.parent_id=s2.folder_id where m2.item_type=2 
                        )t3 on c.mnu_id=t3.mnu_id and c.item_id=t3.item_id and c.item_type=t3.item_type
                                    where t.sync_row_timestamp > @sync_min_timestamp
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                // Calendars are filtered on root_folder_id; calendar_event_tbl below applies the
                // same test through calendar_tbl, matching calendar_id and content_language.
                case "calendar_tbl":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  join syncfolder f on f.folder_id=c.root_folder_id  
                                    where t.sync_row_timestamp > @sync_min_timestamp
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                case "calendar_event_tbl":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  join (select calendar_id,content_language from calendar_tbl m join syncfolder f on f.folder_id=m.root_folder_id)t2 on c.calendar_id=t2.calendar_id and c.content_language=t2.content_language
                                    where t.sync_row_timestamp > @sync_min_timestamp
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                // applies_to_tbl rows pass when target_id is a synced folder; the next three
                // tables look up their ids in this same table.
                case "applies_to_tbl":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  join syncfolder f on f.folder_id=c.target_id 
                        where  t.sync_row_timestamp > @sync_min_timestamp
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                // replace_word_tbl, restricted_ip_tbl and user_rank_tbl use an IN test instead of
                // a join. Their id must be an obj_id in applies_to_tbl that targets a synced
                // folder with target_type 13, and the obj_type is 16, 15 and 17 respectively.
                case "replace_word_tbl":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  where t.sync_row_timestamp > @sync_min_timestamp and t.[replace_word_id] in (select a.obj_id from applies_to_tbl a join syncfolder f on (f.folder_id=a.target_id and a.obj_type = 16 and a.target_type = 13)) 
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                case "restricted_ip_tbl":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  where t.sync_row_timestamp > @sync_min_timestamp and t.[restricted_ip_id] in (select a.obj_id from applies_to_tbl a join syncfolder f on (f.folder_id=a.target_id and a.obj_type = 15 and a.target_type = 13))
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                case "user_rank_tbl":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  where t.sync_row_timestamp > @sync_min_timestamp and t.[user_rank_id] in (select a.obj_id from applies_to_tbl a join syncfolder f on (f.folder_id=a.target_id and a.obj_type = 17 and a.target_type = 13))
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                // The IN subquery reads permissions_tbl a second time to collect the
                // permission_ids whose folder is synced.
                case "permissions_tbl":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  where t.sync_row_timestamp > @sync_min_timestamp and t.permission_id in (select permission_id from permissions_tbl p join syncfolder f on f.folder_id=p.folder_id)
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                // Taxonomy items with a non-zero taxonomy_item_type pass with no folder test; type
                // 0 items pass only when taxonomy_item_id is a content_id in a synced folder.
                case "taxonomy_item_tbl":
                    {
                        
                        var script = new FilterScript(ti);
                        cmdQuery = script.ActualQuery + @"  where t.sync_row_timestamp > @sync_min_timestamp and (c.taxonomy_item_type<>0 or (c.taxonomy_item_type=0 and c.taxonomy_item_id in (select content_id from content c2 join syncfolder s2 on (c2.folder_id=s2.folder_id))))
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                // The URL alias tables do not use syncfolder; rows pass when siteid equals
                // @folder_id, which carries domainId, or is 0. With domainId 42, rows with siteid
                // 42 and siteid 0 are returned.
                case "urlaliasconfig":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = "" + script.ActualQuery + @" where t.sync_row_timestamp > @sync_min_timestamp and (c.siteid=@folder_id or c.siteid=0)
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                // Same site test as urlaliasconfig, further limited to AliasTypeID 3.
                case "urlaliasmapping":
                    {
                        var script = new FilterScript(ti);
                        cmdQuery = "" + script.ActualQuery + @" where t.sync_row_timestamp > @sync_min_timestamp and c.AliasTypeID = 3 and (c.siteid=@folder_id or c.siteid=0)
                        " + script.Union + script.TombstoneQuery + script.OrderBy;
                        break;
                    }
                // An empty query sends the table to the stored-procedure path below.
                default:
                    cmdQuery = "";
                    break;
            }

            if (!string.IsNullOrEmpty(cmdQuery))
            {
                cmd.CommandText = cmdQuery;
                // @folder_id is bound to domainId on every text query, although only the two URL
                // alias clauses reference it.
                cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = domainId;
            }
            else
            {
                // Replaces the command created at the top, so the text type and timeout set there
                // do not carry over to this procedure call.
                cmd = SqlProcCommand("sync_" + ti.Name + "_selectchanges");
            }

            // Added on both paths; Sync Framework fills these session parameters by name, and the
            // text queries depend on @sync_min_timestamp for their change test.
            cmd.Parameters.Add("@sync_metadata_only", SqlDbType.Int);
            cmd.Parameters.Add("@sync_min_timestamp", SqlDbType.BigInt);
            cmd.Parameters.Add("@sync_scope_local_id", SqlDbType.Int);
            cmd.Parameters.Add("@sync_initialize", SqlDbType.Int);

            return cmd;
        }
    }
}
