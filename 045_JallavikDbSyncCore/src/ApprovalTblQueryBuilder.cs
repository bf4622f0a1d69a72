/*
 * Turns a caller-supplied select over the approval table into a sync query by appending a WHERE
 * clause, with one method for each sync kind: folder, content, user-generated content, users and
 * groups. Each method calls EWSCompatibilityHelper.IsCompatible for Tracking against the base
 * class's Version.SiteVersion. When that is true, it reads the *_tracking tables; otherwise it
 * reads the base tables. Every result ends with "and" plus TimestampFilterClause.Generate("t"), so
 * the timestamp condition always applies on top of the scoping condition. Id-list filters are
 * pasted unchanged between the parentheses of IN (...). The non-tracking branches correlate
 * through alias c while the timestamp uses t, so the select statement must bind both aliases
 * there.
 */
namespace Jallavik.DbSync.Core
{
    using System;

    using global::Jallavik.FileSync.Common;

    /// <summary>
    /// Query builder used for syncing approval_tbl
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    public class ApprovalTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUserGeneratedContentSyncQueryBuilder, IUsersSyncQueryBuilder, IGroupsSyncQueryBuilder
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ApprovalTblQueryBuilder"/> class.
        /// </summary>
        /// <param name="siteVersion">The site version.</param>
        public ApprovalTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        {
        }

        /// <summary>
        /// Used for generating query for folder sync
        /// </summary>
        /// <param name="selectStatement">Query that needs to be extended.</param>
        /// <param name="folderIdFilter">Additional where clause</param>
        /// <returns>
        /// The select statement.
        /// </returns>
        [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // Folder sync picks an approval row in either of two cases: its own content sits in a
            // listed folder, or the row's own folder_id is in the list. folderIdFilter is inserted
            // in two places, so it must be a valid list both times.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                // The EXISTS arm joins content_tracking to content_folder_tbl_tracking limited to
                // the listed folders and matches t's content_id and content_language. The whole OR
                // sits in parentheses so that the trailing "and" timestamp clause covers both
                // arms. Without them, AND binding tighter than OR would attach the timestamp only
                // to the t.folder_id arm.
                return selectStatement + @" where  (exists
                                                    (select 'x' from content_tracking con 
                                                        inner join content_folder_tbl_tracking cf on con.folder_id = cf.folder_id and 
                                                                                            cf.folder_id in ("
                       + folderIdFilter + @")
                                                        where con.content_id = t.content_id and 
                                                              con.content_language = t.content_language
                                                    )
                                                    or 	
                                                    t.folder_id in (" + folderIdFilter + @")
                                               )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Same shape on the base content and content_folder_tbl tables, but both the
                // EXISTS correlation and the folder_id arm use alias c, so selectStatement must
                // define c.
                return selectStatement + @" where  (exists
                                                    (select 'x' from content con 
                                                        inner join content_folder_tbl cf on con.folder_id = cf.folder_id and 
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where con.content_id = c.content_id and 
                                                              con.content_language = c.content_language
                                                    )
                                                    or 	
                                                    c.folder_id in (" + folderIdFilter + @")
                                               )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Generates a query for content sync
        /// </summary>
        /// <param name="selectStatement">The select statement for the base query</param>
        /// <param name="template">The content sync filter template</param>
        /// <returns>
        /// The select statement.
        /// </returns>
        [ImplementedFor("8.6+_Packages_ForJalvavia")]
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // Keeps an approval row when its folder holds matching content or its own content
            // matches. template.GetIdAndLangClause() goes through ContentSyncFilter twice, once
            // for alias con and once for alias c.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                // The first arm walks from t.folder_id to the folder table and then to any
                // content_tracking row in that folder that passes the filter. The OR arm is
                // generated for alias c even in this tracking branch, so selectStatement must bind
                // c here as well. The outer parentheses keep the timestamp clause applying to both
                // arms.
                return selectStatement + @" where (exists (select 'x' from content_folder_tbl_tracking cf where cf.folder_id = t.folder_id and exists
                                                (select 'x' from content_tracking con where con.folder_id = cf.folder_id and
                                                    " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                )
                                            ) OR " + ContentSyncFilter.GetInstance().Generate("c", template.GetIdAndLangClause()) + @")
                                                and "
                       + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Base-table form, where the folder is reached through c.folder_id rather than
                // t.folder_id. Both filter arms therefore depend on alias c.
                return selectStatement + @" where (exists (select 'x' from content_folder_tbl cf where cf.folder_id = c.folder_id and exists
                                                (select 'x' from content con where con.folder_id = cf.folder_id and
                                                    " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                )
                                            ) OR " + ContentSyncFilter.GetInstance().Generate("c", template.GetIdAndLangClause()) + @")
                                                and "
                       + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Generates query for user generated content.
        /// </summary>
        /// <param name="selectStatement">The select statement.</param>
        /// <returns>
        /// The select statement.
        /// </returns>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            // Takes no id list. The query keeps approval rows whose user_id exists in the users
            // table at all, so rows with a user_id that has no matching user are dropped.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                // Tracking branch, correlated on t.user_id against users_tracking.
                return selectStatement + @" where exists (select 'x' from users_tracking usr
                                                      where t.user_id = usr.user_id)
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Base branch, correlated on c.user_id against users.
                return selectStatement + @" where exists (select 'x' from users usr
                                                      where c.user_id = usr.user_id)
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Generates query for user sync.
        /// </summary>
        /// <param name="selectStatement">The select statement.</param>
        /// <param name="userIdFilter">The user identifier filter.</param>
        /// <returns>
        /// The select statement.
        /// </returns>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            // Works like the user-generated content query, but the matched user must also be in
            // userIdFilter. The filter must be a non-empty comma-separated list; an empty string
            // would produce "in ()".
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                // For example, with userIdFilter "5,9" the subquery ends with usr.user_id in
                // (5,9). An approval row for user 7 then fails the EXISTS and is skipped whatever
                // its timestamp.
                return selectStatement
                       + @" where exists (select 'x' from users_tracking usr
                                                      where t.user_id = usr.user_id and
                                                      usr.user_id in ("
                       + userIdFilter
                       + @") 
                                                     )
                                        and "
                       + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Base-table form; the correlation uses c.user_id, so alias c must exist in
                // selectStatement.
                return selectStatement
                       + @" where exists (select 'x' from users usr
                                                      where c.user_id = usr.user_id and
                                                      usr.user_id in ("
                       + userIdFilter
                       + @") 
                                                     )
                                        and "
                       + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Generates query for groups sync.
        /// </summary>
        /// <param name="selectStatement">The select statement.</param>
        /// <param name="groupIdFilter">The group identifier filter.</param>
        /// <returns>
        /// The select statement.
        /// </returns>
        public string GenerateGroupsSyncQuery(string selectStatement, string groupIdFilter)
        {
            // Keeps approval rows whose usergroup_id names an existing group that appears in
            // groupIdFilter. The filter is inserted once, inside IN (...).
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                // Tracking branch, matching t.usergroup_id against usergroups_tracking;
                // groupIdFilter "2,4" yields g.usergroup_id in (2,4).
                return selectStatement
                       + @" where exists (select 'x' from usergroups_tracking g
                                                      where t.usergroup_id = g.usergroup_id and
                                                      g.usergroup_id in ("
                       + groupIdFilter
                       + @") 
                                                     )
                                        and "
                       + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Base branch against usergroups, correlated through c.usergroup_id.
                return selectStatement
                   + @" where exists (select 'x' from usergroups g
                                                      where c.usergroup_id = g.usergroup_id and
                                                      g.usergroup_id in ("
                   + groupIdFilter
                   + @") 
                                                     )
                                        and "
                   + TimestampFilterClause.Generate("t");
            }
        }
    }
}
