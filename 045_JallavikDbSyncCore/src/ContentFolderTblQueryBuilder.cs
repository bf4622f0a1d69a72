/*
 * Appends a WHERE clause to a select over the content folder table (alias t) for folder, content,
 * users and groups sync, each ending with the TimestampFilterClause for t. Folder sync filters
 * t.folder_id directly and uses the same SQL for every site version. The other three methods
 * choose *_tracking or base tables by calling EWSCompatibilityHelper.IsCompatible for Tracking.
 * Users and groups sync both go through the preapproval table: a folder qualifies when a
 * preapproval row for it names a listed group, or a group containing a listed user.
 */
namespace Jallavik.DbSync.Core
{
    using System;

    using global::Jallavik.FileSync.Common;

    /// <summary>
    /// Query builder used for syncing content_folder_tbl.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    public class ContentFolderTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUsersSyncQueryBuilder, IGroupsSyncQueryBuilder
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ContentFolderTblQueryBuilder"/> class.
        /// </summary>
        /// <param name="siteVersion">The site version.</param>
        public ContentFolderTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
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
            // string.Format puts folderIdFilter in {0} and the timestamp clause in {1}. For
            // example, "3,7" gives " WHERE t.folder_id IN (3,7) and " followed by the timestamp
            // condition. Only alias t is referenced, so no version switch is needed.
            return selectStatement + string.Format(@" WHERE t.folder_id IN ({0}) and {1}", folderIdFilter, TimestampFilterClause.Generate("t"));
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
            // A folder qualifies when at least one content item stored in it passes the
            // ContentSyncFilter built from the template's id-and-language clause.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                // Tracking branch, correlating content_tracking to the folder through t.folder_id.
                return selectStatement + @" where exists (select 'x' from content_tracking con 
                                                     where con.folder_id = t.folder_id and 
                                                        " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @"
                                                    )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Base branch, correlated through c.folder_id, so selectStatement must bind alias
                // c here.
                return selectStatement + @" where exists (select 'x' from content con 
                                                     where con.folder_id = c.folder_id and 
                                                        " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @"
                                                    )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Generates query for users sync.
        /// </summary>
        /// <param name="selectStatement">The select statement.</param>
        /// <param name="userIdFilter">The user identifier filter.</param>
        /// <returns>The select statement.</returns>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            // Walks from the folder's preapproval rows to their usergroup and then to its user
            // membership, keeping the folder if any listed user belongs to any preapproving group.
            // EXISTS stops at the first match, so a folder reached through several users or groups
            // still appears once.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                // Tracking tables throughout. For example, userIdFilter "12" keeps a folder only
                // if user 12 is in a group holding a preapproval_tbl_tracking row for it.
                return selectStatement + @" where exists (select 'x' from preapproval_tbl_tracking pa 
                                                        inner join usergroups_tracking ug on ug.usergroup_id = pa.usergroup_id
                                                        inner join user_to_group_tbl_tracking utg on ug.usergroup_id = utg.usergroup_id
                                                        where pa.folder_id = t.folder_id and 
                                                        utg.user_id in (" + userIdFilter + @")
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Same join chain on the base tables; unlike other base branches in this file, it
                // still correlates on t.folder_id.
                return selectStatement + @" where exists (select 'x' from preapproval_tbl pa 
                                                        inner join usergroups ug on ug.usergroup_id = pa.usergroup_id
                                                        inner join user_to_group_tbl utg on ug.usergroup_id = utg.usergroup_id
                                                        where pa.folder_id = t.folder_id and 
                                                        utg.user_id in (" + userIdFilter + @")
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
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
            // Matches groups directly on pa.usergroup_id, so no join to the group or membership
            // tables is needed.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                // Tracking branch against preapproval_tbl_tracking.
                return selectStatement + @" where exists (select 'x' from preapproval_tbl_tracking pa 
                                                        where pa.folder_id = t.folder_id and 
                                                        pa.usergroup_id in (" + groupIdFilter + @")
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Base branch against preapproval_tbl, also correlated on t.folder_id.
                return selectStatement + @" where exists (select 'x' from preapproval_tbl pa 
                                                        where pa.folder_id = t.folder_id and 
                                                        pa.usergroup_id in (" + groupIdFilter + @")
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
