/*
 * Builds the WHERE part of SQL queries that choose which email rows to sync, and appends it to a
 * select statement the caller supplies. That statement must give the synced table the alias t,
 * because the correlation and the timestamp clause both refer to t. Each method checks the site
 * version to decide between the plain table names and their _tracking counterparts. A row
 * qualifies when an action request lists its emailId as the requestee email, and that request's
 * requester or requestee owns content in the wanted folders or matching the content filter.
 */
using System;

namespace Jallavik.DbSync.Core
{
	[Serializable]
	[QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class ActionRequestEmailTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// folderIdFilter is pasted as-is between the parentheses of an SQL in, so it must already
        /// be a valid id list such as 5, 9.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // The check runs on every call against Version.SiteVersion, which the base class
            // holds, so one builder gives the same table names for its whole life.
            var isTracking = FileSync.Common.EWSCompatibilityHelper.IsCompatible(FileSync.Common.EWSFunctionality.DbSyncTracking, Version.SiteVersion);

            var tableName = isTracking ? "action_request_tbl_tracking" : "action_request_tbl";
            var userTableName = isTracking ? "users_tracking" : "users";
            var contentTableName = isTracking ? "content_tracking" : "content";
            var folderTableName = isTracking ? "content_folder_tbl_tracking" : "content_folder_tbl";

            // The outer exists ties an action request to t.emailId. The inner exists needs one of
            // that request's two users to own content in a listed folder. For example, with
            // folderIdFilter 5, 9, an email row is picked if a request naming it has a requester
            // or requestee who owns content in folder 5 or 9.
            var query = selectStatement + 
                $" where exists (select 'x' from {tableName} art\r\n                                                        where art.RequesteeEmailId = t.emailId and exists \r\n                                                            (select 'x' from {userTableName} usr\r\n                                                                inner join {contentTableName} con on usr.user_id = con.user_id\r\n                                                                inner join {folderTableName} cf on cf.folder_id = con.folder_id and\r\n                                                                cf.folder_id in ({folderIdFilter})\r\n                                                                where art.RequesterUserId = usr.user_id or \r\n                                                                art.RequesteeUserId = usr.user_id \r\n                                                            )\r\n                                                     )\r\n                                        and " + TimestampFilterClause.Generate("t");

            return query;
        }

        /// <summary>
        /// The site version passes to the base class, which exposes it as Version for the tracking
        /// check.
        /// </summary>
        public ActionRequestEmailTblQueryBuilder(FileSync.Common.VersionDetail siteVersion) : base(siteVersion)
        {}

        /// <summary>
        /// Works like the folder query, but instead of joining folders it narrows the content join
        /// with a clause that the shared ContentSyncFilter instance builds for alias con from the
        /// template's id-and-language clause.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            var isTracking = FileSync.Common.EWSCompatibilityHelper.IsCompatible(FileSync.Common.EWSFunctionality.DbSyncTracking, Version.SiteVersion);
            var tableName = isTracking ? "action_request_tbl_tracking" : "action_request_tbl";
            var userTableName = isTracking ? "users_tracking" : "users";
            var contentTableName = isTracking ? "content_tracking" : "content";
            // The generated filter sits inside the join condition on con, so only content that
            // passes it can link a user to the request.
            var query = selectStatement + 
                        $" where exists (select 'x' from {tableName} art\r\n                                                     where art.RequesteeEmailId = t.emailId and exists \r\n                                                        (select 'x' from {userTableName} usr\r\n                                                         inner join {contentTableName} con on usr.user_id = con.user_id and {BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null)}\r\n                                                         where art.RequesterUserId = usr.user_id or art.RequesteeUserId = usr.user_id \r\n                                                        )\r\n                                                  )\r\n                                        and " + TimestampFilterClause.Generate("t");

            return query;
        }
    }
}
