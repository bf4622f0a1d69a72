/*
 * Builds WHERE clauses that pick board rows (alias t, key board_tbl_id) to sync, and appends them
 * to a caller-supplied select statement. Both methods check the site version to choose plain or
 * _tracking table names. A board qualifies through its entries in the user-to-board link table: at
 * least one linked user must own content in the given folders, or content that passes the content
 * filter. The timestamp clause for alias t is ANDed last.
 */
using System;

namespace Jallavik.DbSync.Core
{
	[Serializable]
	[QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class BoardTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// Hands the site version to the base class, which exposes it as Version.
        /// </summary>
        public BoardTblQueryBuilder(FileSync.Common.VersionDetail siteVersion) : base(siteVersion)
        {}

        /// <summary>
        /// folderIdFilter is pasted into an SQL in list unchanged, so it must be a ready list of
        /// folder ids.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            var isTracking = FileSync.Common.EWSCompatibilityHelper.IsCompatible(FileSync.Common.EWSFunctionality.DbSyncTracking, Version.SiteVersion);
            // Each table name has a _tracking twin, and the site version decides which set the
            // query reads.
            var userToBoardTableName = isTracking ? "user_to_board_tracking" : "user_to_board";
            var userTableName = isTracking ? "users_tracking" : "users";
            var contentTableName = isTracking ? "content_tracking" : "content";
            var folderTableName = isTracking ? "content_folder_tbl_tracking" : "content_folder_tbl";

            // The inner users subquery is tied to utb.user_id, so a board qualifies only when one
            // of its linked users owns content in the chosen folders.
            var query = selectStatement + $@" where exists (select 'x' from {userToBoardTableName} utb 
                                                        where utb.board_id = t.board_tbl_id and exists 
                                                            (select 'x' from {userTableName} usr 
                                                                inner join {contentTableName} con on con.user_id = usr.user_id
                                                                inner join {folderTableName} cf on cf.folder_id = con.folder_id and
                                                                cf.folder_id in ({folderIdFilter})
                                                                where usr.user_id = utb.user_id
                                                            ) 
                                                     )
                                        and {TimestampFilterClause.Generate("t")}";

            return query;
        }

        /// <summary>
        /// Like the folder query, this one ties the content owner to the board's own user through
        /// usr.user_id = utb.user_id.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            var isTracking = FileSync.Common.EWSCompatibilityHelper.IsCompatible(FileSync.Common.EWSFunctionality.DbSyncTracking, Version.SiteVersion);
            var userToBoardTableName = isTracking ? "user_to_board_tracking" : "user_to_board";
            var userTableName = isTracking ? "users_tracking" : "users";
            var contentTableName = isTracking ? "content_tracking" : "content";

            // Here the content filter sits in the WHERE of the users subquery, not in the join,
            // and the other three arguments to Generate are passed as null. For a board linked to
            // users 3 and 7, the board qualifies if user 3 or user 7 owns any content row that
            // passes the filter.
            var query = selectStatement + $@" where exists (select 'x' from {userToBoardTableName} utb where utb.board_id = t.board_tbl_id  and exists 
                                                        (select 'x' from {userTableName} usr
                                                            inner join {contentTableName} con on con.user_id = usr.user_id
                                                            where usr.user_id = utb.user_id and {BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null)}
                                                        ) 
                                                    )
                                        and {TimestampFilterClause.Generate("t")}";
            return query;
        }
    }
}
