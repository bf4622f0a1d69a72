/*
 * Builds filtered sync queries for user-to-group membership rows in folder, content, user and
 * group scopes. Each method appends an exists-based where clause to the caller's select and ends
 * it with the timestamp clause for alias t. Every method first checks the site version against the
 * Approval functionality, reading the *_tracking tables when the check passes and the plain tables
 * when it does not. Folder, content and user scopes test only the membership's user; group scope
 * tests both the membership's group and its user.
 */
using Jallavik.FileSync.Common;
using System;

namespace Jallavik.DbSync.Core
{
	[Serializable]
	[QueryBuilderClass]
	[CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
	public class UserToGroupTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUsersSyncQueryBuilder, IGroupsSyncQueryBuilder
	{
		public UserToGroupTblQueryBuilder(VersionDetail siteVersion)
			: base(siteVersion)
		{

		}

        /// <summary>
        /// A membership row is kept when its user owns content in a listed folder, whichever group
        /// the row points to. For example, folder filter "3,4" keeps every group membership of a
        /// user who owns content in folder 3. The folder list sits on the content_folder_tbl join,
        /// so that table must hold the folder.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from users_tracking usr
                                                        inner join content_tracking con on con.user_id = usr.user_id
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where usr.user_id = t.user_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            return selectStatement + @" where exists (select 'x' from users usr
                                                        inner join content con on con.user_id = usr.user_id
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where usr.user_id = t.user_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Works like the folder query, but content is chosen by ContentSyncFilter on alias con
        /// with the template's id-and-language clause. As a result, all memberships of the owners
        /// of the selected content qualify.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
			if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from users_tracking usr
                                                        inner join content_tracking con on con.user_id = usr.user_id
                                                        where usr.user_id = t.user_id and
                                                        " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            return selectStatement + @" where exists (select 'x' from users usr
                                                        inner join content con on con.user_id = usr.user_id
                                                        where usr.user_id = t.user_id and
                                                        " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// The subquery checks both that the membership's user is listed and that the user exists
        /// in the chosen users table. A listed id with no users row therefore drops its
        /// memberships; for example, "5" gives usr.user_id in (5).
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from users_tracking usr
                                                        where usr.user_id = t.user_id and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            return selectStatement + @" where exists (select 'x' from users usr
                                                        where usr.user_id = t.user_id and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

		/// <summary>
		/// Group scope needs two conditions to hold. The row's group must be listed and present in
		/// usergroups, and the row's user must exist and belong, through the user-to-group table,
		/// to at least one listed group.
		/// </summary>
		public string GenerateGroupsSyncQuery(string selectStatement, string groupIdFilter)
		{
			if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
			{
                // groupIdFilter is spliced into both in (...) lists, so "1,2" appears twice in the
                // statement. The first exists correlates on the row's usergroup_id and the second
                // on its user_id, and both must hold together with the timestamp clause.
                return selectStatement + @" where exists (select 'x' from usergroups_tracking ug
                                                        where t.[usergroup_id] in (" + groupIdFilter + @") and
                                                         t.[usergroup_id] = ug.usergroup_id
                                                     )
                                        and exists (select 'x' from users_tracking usr
                                                        inner join user_to_group_tbl_tracking utg
                                                        on utg.user_id = usr.user_id and 
                                                        utg.usergroup_id in (" + groupIdFilter + @")
                                                        where usr.user_id = t.user_id
                                                   )
                                        and " + TimestampFilterClause.Generate("t");
			}
            return selectStatement + @" where exists (select 'x' from usergroups ug
                                                        where t.[usergroup_id] in (" + groupIdFilter + @") and
                                                         t.[usergroup_id] = ug.usergroup_id
                                                     )
                                        and exists (select 'x' from users usr
                                                        inner join user_to_group_tbl utg
                                                        on utg.user_id = usr.user_id and 
                                                        utg.usergroup_id in (" + groupIdFilter + @")
                                                        where usr.user_id = t.user_id
                                                   )
                                        and " + TimestampFilterClause.Generate("t");
        }
    }
}
