/*
 * Builds five sync queries for a preapproval table keyed by folder_id and usergroup_id, each by
 * appending a WHERE clause to a select the caller supplies. The folder query tests folder_id
 * directly. The content query requires that content in the row's folder passes the content filter.
 * The user-generated, user and group queries go through the user group table, and the user query
 * also goes through its membership table to users. Every method runs the ShadowTable compatibility
 * check on Version.SiteVersion to choose between *_tracking and base tables, and every query ends
 * with the TimestampFilterClause condition for alias t.
 */
using Jallavik.FileSync.Common;
using System;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// PreapprovalTblQueryBuilder class
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class PreapprovalTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUserGeneratedContentSyncQueryBuilder, IUsersSyncQueryBuilder, IGroupsSyncQueryBuilder
    {
        public PreapprovalTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }

        /// <summary>
        /// No join is needed, because the row carries folder_id itself. folderIdFilter is inserted
        /// verbatim into IN (...): for example "12,15" gives t.folder_id in (12,15).
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ShadowTable, Version.SiteVersion))
            {
                return selectStatement + @" where t.folder_id in (" + folderIdFilter + @")
                                              and " + TimestampFilterClause.Generate("t");
            }

            // The base-table branch tests c.folder_id, so the select must define alias c as well
            // as t.
            return selectStatement + @" where c.folder_id in (" + folderIdFilter + @")
                                              and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// A preapproval is kept when its folder holds at least one content item passing the
        /// ContentSyncFilter condition for alias con; the EXISTS keeps it once however many items
        /// match.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ShadowTable, Version.SiteVersion))
            {
                // The filter text follows a literal "and", so ContentSyncFilter must return a
                // complete boolean expression.
                return selectStatement + @" where exists (select 'x' from content_folder_tbl_tracking cf 
                                                        inner join content_tracking con on con.folder_id = cf.folder_id 
                                                        where t.folder_id = cf.folder_id and 
                                                        " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // Base-table form, correlated on c.folder_id.
            return selectStatement + @" where exists (select 'x' from content_folder_tbl cf 
                                                        inner join content con on con.folder_id = cf.folder_id 
                                                        where c.folder_id = cf.folder_id and 
                                                        " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Keeps preapprovals whose user group still exists.
        /// </summary>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            // Shadow-table sites read usergroups_tracking; older sites read the live usergroups
            // table.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ShadowTable, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from usergroups_tracking ug
					                                          where t.usergroup_id = ug.usergroup_id)
                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement + @" where exists (select 'x' from usergroups ug
					                                          where c.usergroup_id = ug.usergroup_id)
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Keeps a preapproval whose user group has at least one member listed in userIdFilter,
        /// found through user_to_group_tbl. With filter "4,8" the test is usr.user_id in (4,8), and
        /// a group with no listed members drops out.
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ShadowTable, Version.SiteVersion))
            {
                // The three-table join needs the group, the membership row and the user row all
                // present for a match.
                return selectStatement + @" where exists (select 'x' from usergroups_tracking ug
                                                        inner join user_to_group_tbl_tracking utg on  ug.usergroup_id = utg.usergroup_id
                                                        inner join users_tracking usr on usr.user_id = utg.user_id
                                                        where t.usergroup_id = ug.usergroup_id and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // Base-table form of the same membership test, correlated on c.usergroup_id.
            return selectStatement + @" where exists (select 'x' from usergroups ug
                                                        inner join user_to_group_tbl utg on  ug.usergroup_id = utg.usergroup_id
                                                        inner join users usr on usr.user_id = utg.user_id
                                                        where c.usergroup_id = ug.usergroup_id and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Keeps preapprovals whose usergroup_id is in groupIdFilter and still has a row in the
        /// user group table. The filter is inserted verbatim, so it must be a non-empty list.
        /// </summary>
        public string GenerateGroupsSyncQuery(string selectStatement, string groupIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ShadowTable, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from usergroups_tracking ug
                                                        where t.usergroup_id = ug.usergroup_id and
                                                        ug.usergroup_id in (" + groupIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            // Base-table form, correlated on c.usergroup_id.
            return selectStatement + @" where exists (select 'x' from usergroups ug
                                                        where c.usergroup_id = ug.usergroup_id and
                                                        ug.usergroup_id in (" + groupIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }
    }
}
