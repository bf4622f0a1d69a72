/*
 * Builds WHERE clauses that pick action request rows to sync, and appends each one to a
 * caller-supplied select statement. Every method but the users query checks the site version to
 * choose plain or _tracking tables and the alias that the request columns are read from. A request
 * qualifies when its requester or requestee user matches the scope of the method: content in given
 * folders, content passing the content filter, any existing user, or a given user id list. Every
 * query ends with the timestamp clause built for alias t.
 */
using System;

namespace Jallavik.DbSync.Core
{
	[Serializable]
	[QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class ActionRequestTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUserGeneratedContentSyncQueryBuilder, IUsersSyncQueryBuilder
    {
        /// <summary>
        /// The site version goes to the base class and is later read back through Version.
        /// </summary>
        public ActionRequestTblQueryBuilder(FileSync.Common.VersionDetail siteVersion) : base(siteVersion)
        {}

        /// <summary>
        /// folderIdFilter is inserted raw into an SQL in list, so it must already be formatted, for
        /// example 2, 6.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            var isTracking = FileSync.Common.EWSCompatibilityHelper.IsCompatible(FileSync.Common.EWSFunctionality.DbSyncTracking, Version.SiteVersion);
            var userTableName = isTracking ? "users_tracking" : "users";
            var contentTableName = isTracking ? "content_tracking" : "content";
            var folderTableName = isTracking ? "content_folder_tbl_tracking" : "content_folder_tbl";
            // In tracking mode the request columns are read from alias t, otherwise from alias c.
            // The timestamp clause below is always built for t.
            var alias = isTracking ? "t" : "c";

            // A request row passes when its requester or requestee owns content that sits in one
            // of the listed folders.
            var query = selectStatement + $@" where exists (select 'x' from {userTableName} usr 
                                                        inner join {contentTableName} con on usr.user_id = con.user_id 
                                                        inner join {folderTableName} cf on cf.folder_id = con.folder_id and 
                                                                                            cf.folder_id in ({folderIdFilter})
                                                        where {alias}.RequesterUserId = usr.user_id or 
                                                              {alias}.RequesteeUserId = usr.user_id 
                                                     )
                                        and {TimestampFilterClause.Generate("t")}";

            return query;
        }

        /// <summary>
        /// The content join is narrowed by the ContentSyncFilter clause for alias con, built from
        /// the template's id-and-language clause. The other three arguments are passed as null.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            var isTracking = FileSync.Common.EWSCompatibilityHelper.IsCompatible(FileSync.Common.EWSFunctionality.DbSyncTracking, Version.SiteVersion);
            var userTableName = isTracking ? "users_tracking" : "users";
            var contentTableName = isTracking ? "content_tracking" : "content";
            var alias = isTracking ? "t" : "c";

            // A request passes when either of its users owns at least one content row that
            // satisfies the generated filter.
            var query = selectStatement + $@" where exists (select 'x' from {userTableName} usr 
                                                        inner join {contentTableName} con on usr.user_id = con.user_id and
                                                        {BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null)} 
                                                        where {alias}.RequesterUserId = usr.user_id or {alias}.RequesteeUserId = usr.user_id 
                                                     )
                                        and {TimestampFilterClause.Generate("t")}";
            return query;
        }

        /// <summary>
        /// Takes no id list: any request whose requester or requestee exists in the user table
        /// qualifies, subject to the timestamp clause.
        /// </summary>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            var isTracking = FileSync.Common.EWSCompatibilityHelper.IsCompatible(FileSync.Common.EWSFunctionality.DbSyncTracking, Version.SiteVersion);
            var userTableName = isTracking ? "users_tracking" : "users";
            var alias = isTracking ? "t" : "c";

            // Only the user table is checked here; there is no content or folder join.
            var query = selectStatement + $@" where exists (select 'x' from {userTableName} usr
                                                      where {alias}.RequesterUserId = usr.user_id or {alias}.RequesteeUserId = usr.user_id)
                                        and {TimestampFilterClause.Generate("t")}";
            return query;
        }

        /// <summary>
        /// This query always reads the plain users table and always uses alias c, whatever the site
        /// version. The user id list limits both the requester and the requestee branch.
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            // For example, with userIdFilter 4, 8, a request from user 4 to user 11 qualifies
            // through its requester, and a request from 11 to 12 does not.
            var query = selectStatement + $@" where exists (select 'x' from users usr
                                                      where (c.RequesterUserId = usr.user_id or c.RequesteeUserId = usr.user_id) and
                                                      usr.user_id in ({userIdFilter}) 
                                                     )
                                        and {TimestampFilterClause.Generate("t")}";
            return query;
        }
    }
}
