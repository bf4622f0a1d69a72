/*
 * Builds filtered sync queries for user group rows in four scopes: folder, content, user and
 * group. Each method appends a where clause to the caller's select statement and ends it with the
 * timestamp clause generated for alias t, so the select must name the synced table t. The folder,
 * content and user methods check whether the site version is compatible with the Approval
 * functionality. When it is, they read the *_tracking tables; when it is not, they read the plain
 * tables, which have the same shape. The group method makes no such check.
 */
using Jallavik.FileSync.Common;
using System;
using System.Linq;

namespace Jallavik.DbSync.Core
{
	[Serializable]
	[QueryBuilderClass]
	[CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
	public class UserGroupsQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUsersSyncQueryBuilder, IGroupsSyncQueryBuilder
	{
		public UserGroupsQueryBuilder(VersionDetail siteVersion)
			:base(siteVersion)
		{

		}

        /// <summary>
        /// Keeps a group only when some approval row names it and that approval's content lives in
        /// one of the listed folders. folderIdFilter lands inside in (...) unchanged, so "10,12"
        /// gives con.folder_id in (10,12).
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
            {
                // The content join matches language as well as id, so an approval on one language
                // of a content item does not pull groups in through another language of the same
                // item.
                return selectStatement + @" where exists (select 'x' from approval_tbl_tracking app 
                                                        inner join content_tracking con on con.content_id = app.content_id and 
                                                                                  con.content_language = app.content_language
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                                            con.folder_id in ("+folderIdFilter+@")
                                                        WHERE app.usergroup_id = t.usergroup_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            return selectStatement + @" where exists (select 'x' from approval_tbl app 
                                                        inner join content con on con.content_id = app.content_id and 
                                                                                  con.content_language = app.content_language
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                                            con.folder_id in (" + folderIdFilter + @")
                                                        WHERE app.usergroup_id = t.usergroup_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// The content-scope condition comes from ContentSyncFilter, applied to the approval alias
        /// app with the template's id-and-language clause; the three trailing arguments are passed
        /// as null. A group qualifies when any of its approvals matches that condition.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
			if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
            {
				return selectStatement + @" where exists (select 'x' from approval_tbl_tracking app WHERE app.usergroup_id = t.usergroup_id and 
                                                      " + ContentSyncFilter.GetInstance().Generate("app", template.GetIdAndLangClause(), null, null, null) + @"
                                                )
                                        and " + TimestampFilterClause.Generate("t");
            }
            return selectStatement + @" where exists (select 'x' from approval_tbl app WHERE app.usergroup_id = t.usergroup_id and 
                                                      " + ContentSyncFilter.GetInstance().Generate("app", template.GetIdAndLangClause(), null, null, null) + @"
                                                )
                                        and " + TimestampFilterClause.Generate("t");

        }

		/// <summary>
		/// A group qualifies in either of two ways: some listed user belongs to it through the
		/// user-to-group table, or a user_id column of the row is itself in the list. The outer
		/// parentheses keep the or inside the filter; without them the final and would bind
		/// tighter, and rows matched by the user_id branch would escape the timestamp condition.
		/// </summary>
		public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
		{
			if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
			{
                return selectStatement + @" where (exists (select 'x' from user_to_group_tbl_tracking utg
                                                      inner join users_tracking usr on usr.user_id = utg.user_id
                                                      where t.usergroup_id = utg.usergroup_id and
                                                      usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        /* Defect: 69832 Start- User_id Filter */
                                        or t.user_id in (" + userIdFilter + @")) 
                                        /* Defect: 69832 End- User_id Filter */
                                        and " + TimestampFilterClause.Generate("t");
			}
            return selectStatement + @" where (exists (select 'x' from user_to_group_tbl utg
                                                      inner join users usr on usr.user_id = utg.user_id
                                                      where t.usergroup_id = utg.usergroup_id and
                                                      usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        /* Defect: 69832 Start- User_id Filter */
                                        or c.user_id in (" + userIdFilter + @")) 
                                        /* Defect: 69832 End- User_id Filter */
                                        and " + TimestampFilterClause.Generate("t");
		}

        /// <summary>
        /// Group sync needs no subquery, because the row's usergroup_id is tested against the list
        /// directly; for example, "4" gives t.[usergroup_id] in (4). No related table is read, so
        /// no version branch is taken.
        /// </summary>
        public string GenerateGroupsSyncQuery(string selectStatement, string groupIdFilter)
        {
            return selectStatement + @" where t.[usergroup_id] in (" + groupIdFilter + @") 
                                        and " + TimestampFilterClause.Generate("t");
        }
    }
}
