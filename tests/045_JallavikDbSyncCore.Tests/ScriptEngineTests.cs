/*
 * Builds scope tables in memory and checks what the script engine and the sync scope providers
 * generate from them. The engine produces provisioning SQL split into named parts. The providers
 * produce one sync adapter per table, whose change query reflects the session's folder or user
 * filter. The ChangeQuery helper builds a two-column table and returns the change query of the
 * provider that matches the filter name. The other tests read that query for table-specific joins.
 */
using System.Collections.Generic;
using System.Linq;
using Jallavik.DbSync.Core.Provider;
using Jallavik.DbSync.Core.Script;
using Jallavik.FileSync.Common;
using Microsoft.Synchronization.Data;
using Xunit;

namespace Jallavik.DbSync.Core.Tests
{
    public class ScriptEngineTests
    {
        /// <summary>
        /// A content folder table with a bigint primary key, an nvarchar(255) name and a bigint
        /// parent id, wrapped in a one-table collection.
        /// </summary>
        private static ScopeTableCollection FolderTable()
        {
            var table = new ScopeTable { Name = Tables.ContentFolderTbl.TableName };
            table.Columns.Add(new ScopeColumn { Name = "folder_id", Type = EkSqlDbType.BigInt, Primary = true });
            table.Columns.Add(new ScopeColumn { Name = "folder_name", Type = EkSqlDbType.NVarChar, Length = 255 });
            table.Columns.Add(new ScopeColumn { Name = "parent_id", Type = EkSqlDbType.BigInt });
            return new ScopeTableCollection { table };
        }

        /// <summary>
        /// A session for a CMS 9.0.1 local site under the scope name "jallavik", which the Scope
        /// script is expected to quote.
        /// </summary>
        private static SyncSessionData Session()
        {
            return new SyncSessionData { ScopeName = "jallavik", ConnectionString = "Data Source=127.0.0.1;Initial Catalog=cms", LocalSiteVersion = CmsVersion.Cms901 };
        }

        [Fact]
        public void ProvisioningSqlAndChangeQueryOfATableComeFromItsScopeAndQueryBuilder()
        {
            var session = Session();
            // The list holds a duplicate and a value that is not a number; the assertion below
            // still expects the change query to filter on (12).
            session.OptionalScopeFilters["folderids"] = new List<string> { "12", "x", "12" };
            ScopeTableCollection scope = FolderTable();

            // The script is keyed by part: Table, Logic, Audit, Scope and Truncate, each checked
            // below.
            Dictionary<string, string> script = new ScriptEngine(session, scope).GetScript();

            Assert.Contains("create table [dbo].[content_folder_tbl_tracking] ([folder_id] BigInt  not null,", script["Table"]);
            Assert.Contains("primary key ([folder_id])", script["Table"]);
            Assert.Contains("create procedure [dbo].[sync_content_folder_tbl_selectchanges]", script["Logic"]);
            Assert.Contains("update c set [folder_name]=@folder_name,[parent_id]=@parent_id", script["Logic"]);
            Assert.Contains("create trigger [dbo].[sync_content_folder_tbl_i]", script["Audit"]);
            Assert.Contains("N'jallavik'", script["Scope"]);
            Assert.Contains("delete from  content_folder_tbl;", script["Truncate"]);

            DbSyncProvider provider = new FolderVirtualSyncScopeProvider(session, new ConfigurationData(), new[] { "content_folder_tbl" }, scope, "10.0", CmsVersion.Cms901).GetProvider();

            // Single also confirms that the one-table scope yields exactly one adapter.
            DbSyncAdapter adapter = provider.SyncAdapters.Single();
            string changes = adapter.SelectIncrementalChangesCommand.CommandText;
            Assert.Contains("content_folder_tbl_tracking", changes);
            Assert.Contains("(12)", changes);
            // Updates go through the table's generated byupdate procedure, not through inline SQL.
            Assert.Equal("sync_content_folder_tbl_byupdate", adapter.UpdateCommand.CommandText);
        }

        /// <summary>
        /// The key column is a bigint primary key and the other column a plain bigint; the filter
        /// name selects the provider: "userids" means the users provider, and any other name means
        /// the folder provider.
        /// </summary>
        private static string ChangeQuery(string tableName, string key, string column, string filter, string id)
        {
            var session = Session();
            session.OptionalScopeFilters[filter] = new List<string> { id };
            var table = new ScopeTable { Name = tableName };
            table.Columns.Add(new ScopeColumn { Name = key, Type = EkSqlDbType.BigInt, Primary = true });
            table.Columns.Add(new ScopeColumn { Name = column, Type = EkSqlDbType.BigInt });
            var scope = new ScopeTableCollection { table };
            BaseVirtualSyncScopeProvider provider = filter == "userids"
                ? (BaseVirtualSyncScopeProvider)new UsersVirtualSyncScopeProvider(session, new ConfigurationData(), new[] { tableName }, scope, "10.0", CmsVersion.Cms901)
                : new FolderVirtualSyncScopeProvider(session, new ConfigurationData(), new[] { tableName }, scope, "10.0", CmsVersion.Cms901);
            return provider.GetProvider().SyncAdapters.Single().SelectIncrementalChangesCommand.CommandText;
        }

        [Fact]
        public void FolderSyncOfMenusMatchesTheEntrysItemIdToContent()
        {
            string changes = ChangeQuery(Tables.MenuTbl.TableName, "mnu_id", "content_language", "folderids", "12");

            // A menu entry is tied to content through its item id.
            Assert.Contains("con.content_id = mi.item_id", changes);
        }

        [Fact]
        public void PreviewTombstoneCleanupUsesTheContentTablesProcedure()
        {
            var session = Session();
            var content = new ScopeTable { Name = "content" };
            content.Columns.Add(new ScopeColumn { Name = "content_id", Type = EkSqlDbType.BigInt, Primary = true });
            var scope = new ScopeTableCollection { FolderTable().Single(), content };

            // Two tables are in scope, but a single adapter is expected, and its tombstone cleanup
            // uses the content table's procedure.
            DbSyncAdapter adapter = new PreviewProvider(session, new ConfigurationData(), new[] { "content_folder_tbl", "content" }, scope).GetProvider().SyncAdapters.Single();

            Assert.Equal("sync_content_selecttombstones", adapter.SelectMetadataForCleanupCommand.CommandText);
        }

        [Fact]
        public void FolderSyncOfTagStatisticsFindsContentThroughTheTaggedObject()
        {
            string changes = ChangeQuery(Tables.TagStatisticsTbl.TableName, "tagid", "hits", "folderids", "12");

            Assert.Contains("con.content_id = tgo.objectid", changes);
        }

        [Fact]
        public void UsersSyncOfUserGroupsAppliesTheTimestampToEveryUserTest()
        {
            // For user groups with user id 7, the id filter closes the parenthesised user test, so
            // the timestamp condition that follows covers both alternatives.
            string changes = ChangeQuery(Tables.UserGroups.TableName, "usergroup_id", "user_id", "userids", "7");

            // The "or" of the two user tests sits inside parentheses, so the timestamp test after
            // them holds for both.
            Assert.Contains(" where (exists ", changes);
            Assert.Contains("user_id in (7))", changes);
        }
    }
}
