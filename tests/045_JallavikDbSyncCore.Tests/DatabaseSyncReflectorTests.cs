using System;
using System.Linq;
using Jallavik.FileSync.Common;
using Xunit;

namespace Jallavik.DbSync.Core.Tests
{
    public class DatabaseSyncReflectorTests
    {
        [Fact]
        public void QueryBuildersAreFoundByTheirAttribute()
        {
            // A second call must return the same list instance, which Assert.Same checks below.
            var builders = DatabaseSyncReflector.GetAllQueryBuilderTypes();

            Assert.Contains(typeof(NavTblQueryBuilder), builders);
            Assert.Contains(typeof(NavStageTblQueryBuilder), builders);
            // The base builder is not in the list, and every type in it carries
            // QueryBuilderClassAttribute itself, not only through inheritance.
            Assert.DoesNotContain(typeof(BaseTableQueryBuilder), builders);
            Assert.All(builders, t => Assert.True(t.IsDefined(typeof(QueryBuilderClassAttribute), false), t.FullName));
            // The lookup is cached: a second call gives the same list.
            Assert.Same(builders, DatabaseSyncReflector.GetAllQueryBuilderTypes());
        }

        [Fact]
        public void QueryBuildersByNameLeaveOutInterfacesTheBaseAndEntityBuilders()
        {
            // The name-based lookup is checked to exclude interfaces, the base builder and any
            // type whose full name contains "SyncQueryBuilder".
            var builders = DatabaseSyncReflector.GetAllQueryBuilderTypesFromName();

            Assert.Contains(typeof(NavTblQueryBuilder), builders);
            Assert.DoesNotContain(builders, t => t.IsInterface);
            Assert.DoesNotContain(builders, t => t.Name == "BaseTableQueryBuilder");
            Assert.DoesNotContain(builders, t => t.FullName.Contains("SyncQueryBuilder"));
        }

        [Fact]
        public void ACollectionQueryBuilderFiltersByItsIdsAndTheChangeTimestamp()
        {
            var builder = new NavTblQueryBuilder(VersionParser.ParseVersionString("9.1.0.15", CmsVersion.Phoenix));

            // The id list "3,5" is placed in an IN clause on nav_id after the given select, and
            // the query ends with the change timestamp test.
            string sql = builder.GenerateCollectionSyncQuery("select t.* from content t", "3,5");

            Assert.StartsWith("select t.* from content t where t.nav_id IN (3,5)", sql);
            Assert.EndsWith("t.sync_row_timestamp > @sync_min_timestamp ", sql);
        }

        [Fact]
        public void AnApprovalFolderQueryTiesTheContentToTheApprovalRow()
        {
            var builder = new ApprovalTblQueryBuilder(VersionParser.ParseVersionString("9.1.0.15", CmsVersion.Phoenix));

            string sql = builder.GenerateFolderSyncQuery("select t.* from approval_tbl c right join approval_tbl_tracking t on (c.[id]=t.[id])", "12");

            // The folder query joins content to the approval row by both content id and language;
            // \s+ allows for line breaks in the generated SQL.
            Assert.Matches(@"where con\.content_id = c\.content_id and\s+con\.content_language = c\.content_language", sql);
        }

        [Fact]
        public void AnActionRequestUsersQueryLimitsBothUsersToTheChosenIds()
        {
            var builder = new ActionRequestTblQueryBuilder(VersionParser.ParseVersionString("9.1.0.15", CmsVersion.Phoenix));

            string sql = builder.GenerateUsersSyncQuery("select t.* from action_request_tbl c right join action_request_tbl_tracking t on (c.[id]=t.[id])", "7");

            // One parenthesised "or" covers both the requester and the requestee, so the ids
            // chosen limit either user.
            Assert.Contains("(c.RequesterUserId = usr.user_id or c.RequesteeUserId = usr.user_id) and", sql);
        }

        [Fact]
        public void AFlagObjectFolderQueryAppliesTheChangeTimestampToBothBranches()
        {
            var builder = new FlagObjectTblQueryBuilder(VersionParser.ParseVersionString("9.1.0.15", CmsVersion.Phoenix));

            string sql = builder.GenerateFolderSyncQuery("select t.* from flag_object_tbl c right join flag_object_tbl_tracking t on (c.[id]=t.[id])", "12");

            // The regex requires the timestamp test after the closing parentheses at the very end,
            // so it applies to both exists branches.
            Assert.Contains(" where (exists ", sql);
            Assert.Matches(@"\)\)\s+and\s+t\.sync_row_timestamp > @sync_min_timestamp\s*$", sql);
        }
    }
}
