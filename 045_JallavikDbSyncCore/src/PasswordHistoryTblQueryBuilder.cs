/*
 * Builds folder, content, user-generated-content and user sync queries for a password history
 * table by appending a WHERE clause to a caller-supplied select. Each history row is linked to its
 * user through the userId column. Depending on the method, the row is kept when that user owns
 * content in listed folders, owns content passing the content filter, simply exists, or is in a
 * listed set of user ids. Each method switches between *_tracking and base tables by the
 * ShadowTable compatibility check on Version.SiteVersion. Each ends with the TimestampFilterClause
 * condition for alias t.
 */
using Jallavik.FileSync.Common;
using System;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// PasswordHistoryTblQueryBuilder class
    /// </summary>
    [Serializable]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    [QueryBuilderClass]
    public class PasswordHistoryTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUserGeneratedContentSyncQueryBuilder, IUsersSyncQueryBuilder
    {
        public PasswordHistoryTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }

        /// <summary>
        /// A history row qualifies when its user owns at least one content item in a listed folder;
        /// EXISTS returns the row once however many items match. folderIdFilter is spliced into IN
        /// (...) as given, so it must be a non-empty comma-separated list.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ShadowTable, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from users_tracking usr
                                                        inner join content_tracking con on con.user_id = usr.user_id
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where usr.user_id = t.userId
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // The base-table branch correlates through c.userId, so the caller's select must
            // define alias c together with t.
            return selectStatement + @" where exists (select 'x' from users usr
                                                        inner join content con on con.user_id = usr.user_id
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where usr.user_id = c.userId
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Joins the user to their content and appends the ContentSyncFilter condition for alias
        /// con after a literal "and", so the generated text must be a full boolean expression.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ShadowTable, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from users_tracking usr
                                                        inner join content_tracking con on con.user_id = usr.user_id
                                                        where usr.user_id = t.userId and
                                                        " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                    )
                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement + @" where exists (select 'x' from users usr
                                                        inner join content con on con.user_id = usr.user_id
                                                        where usr.user_id = c.userId and
                                                        " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                    )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Keeps history rows whose user row exists, with no caller-supplied filter.
        /// </summary>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ShadowTable, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from users_tracking usr
                                                      where usr.user_id = t.userId)
                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement + @" where exists (select 'x' from users usr
                                                      where usr.user_id = c.userId)
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Restricts to users listed in userIdFilter: for example "2,6" becomes usr.user_id in
        /// (2,6). A history row whose user row is absent is dropped even if its id is listed.
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ShadowTable, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from users_tracking usr
                                                        where usr.user_id = t.userId and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // Base-table form of the same test, correlated on c.userId.
            return selectStatement + @" where exists (select 'x' from users usr
                                                        where usr.user_id = c.userId and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }
    }
}
