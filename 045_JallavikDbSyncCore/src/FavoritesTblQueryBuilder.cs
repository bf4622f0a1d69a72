/*
 * Builds SQL that keeps rows of the outer table t according to their user_id, for four scopes.
 * These are users with content in listed folders, users with content picked by a content filter,
 * any known user, and users in an id list. Every method appends a correlated EXISTS subquery and
 * the timestamp clause for t to the caller's select statement. Each method has two texts. One
 * reads users_tracking, content_tracking and content_folder_tbl_tracking for a site version that
 * passes the v85EWS check. The other reads users, content and content_folder_tbl.
 */
namespace Jallavik.DbSync.Core
{
    using System;
    using System.Linq;
    using Jallavik.FileSync.Common;

    /// <summary>
    /// Query builder for Favorites table.
    /// </summary>
        [Serializable]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    [QueryBuilderClass]
    public class FavoritesTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUserGeneratedContentSyncQueryBuilder, IUsersSyncQueryBuilder
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="FavoritesTblQueryBuilder"/> class.
        /// </summary>
        /// <param name="siteVersion">The site version.</param>
        public FavoritesTblQueryBuilder(VersionDetail siteVersion)
            : base(siteVersion)
        {
        }

        /// <summary>
        /// The userid must have content in the tracked folder.
        /// </summary>
        /// <param name="selectStatement">The select statement.</param>
        /// <param name="folderIdFilter">The folder id filter clause.</param>
        /// <returns>The query.</returns>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // The user row is required as well as the content row, so a user_id with content in
            // the listed folders but no row in the users table is not included.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.v85EWS, Version.SiteVersion))
            {
                // Tracking form: t's user must own at least one content_tracking row whose folder
                // is in the folderIdFilter list. The list is pasted into IN ( ) inside the join
                // condition, and several such content rows still count once under EXISTS.
                return selectStatement + @" where exists (select 'x' from users_tracking usr 
                                                        inner join content_tracking con on usr.user_id = con.user_id
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and 
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where t.user_id = usr.user_id 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Base-table text with the same joins through users, content and
                // content_folder_tbl.
                return selectStatement + @" where exists (select 'x' from users usr 
                                                        inner join content con on usr.user_id = con.user_id
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and 
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where c.user_id = usr.user_id 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// The userid must have changed content in order for this record to be included.
        /// </summary>
        /// <param name="selectStatement">The select statement</param>
        /// <param name="template">The template</param>
        /// <returns>The sql query</returns>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // The content condition is generated by BaseSyncFilter<ContentSyncFilter> for alias
            // con from template.GetIdAndLangClause(). It sits in the ON clause of the content
            // join, so only content rows that meet it link the user.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.v85EWS, Version.SiteVersion))
            {
                // Tracking form: t's user_id must match a users_tracking row whose user owns a
                // content_tracking row meeting the condition.
                return selectStatement + @" where exists (select 'x' from users_tracking usr 
                                                        inner join content_tracking con on usr.user_id = con.user_id and
                                                        " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                        where t.user_id = usr.user_id 
                                                      )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Base-table form reading users and content, with the generated condition again in
                // the join.
                return selectStatement + @" where exists (select 'x' from users usr 
                                                        inner join content con on usr.user_id = con.user_id and
                                                        " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                        where c.user_id = usr.user_id 
                                                      )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// UserId tracking is controlled by the users table.
        /// </summary>
        /// <param name="selectStatement">The select statement</param>
        /// <returns>The query builder</returns>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            // No folder or content condition applies here; only the user's presence in the users
            // table is tested, plus the timestamp clause for t.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.v85EWS, Version.SiteVersion))
            {
                // t is kept when its user_id exists in users_tracking.
                return selectStatement + @" where exists (select 'x' from users_tracking usr 
                                                      where t.user_id = usr.user_id)
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                return selectStatement + @" where exists (select 'x' from users usr 
                                                      where c.user_id = usr.user_id)
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// The userid must have have been updated in the users table.
        /// </summary>
        /// <param name="selectStatement">The select statement.</param>
        /// <param name="userIdFilter">The user id filter clause.</param>
        /// <returns>The sql query</returns>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            // userIdFilter is pasted verbatim inside IN ( ), so it must be text that is valid
            // there.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.v85EWS, Version.SiteVersion))
            {
                // t is kept when its user_id has a users_tracking row and also appears in the
                // userIdFilter list.
                return selectStatement + @" where exists (select 'x' from users_tracking usr 
                                                        where t.user_id = usr.user_id and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from users usr 
                                                        where c.user_id = usr.user_id and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
