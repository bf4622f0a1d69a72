/*
 * Builds filtered sync queries for user permission rows in folder, content and user scopes. Each
 * method appends a where clause to the caller's select statement and finishes it with the
 * timestamp clause for alias t. When the site version is compatible with Approval, the subqueries
 * read the *_tracking tables; otherwise they read the plain tables of identical structure. The
 * folder and content queries climb a three-level chain of nested exists tests. The chain runs from
 * the permission row to Permission_Desc, then to user_permission entries for that description,
 * then to users who own content in the requested scope.
 */
using Jallavik.FileSync.Common;
using System;
using System.Linq;

namespace Jallavik.DbSync.Core
{
	[Serializable]
	[CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
	[QueryBuilderClass]
	public class UserPermissionQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUsersSyncQueryBuilder
	{
		public UserPermissionQueryBuilder(VersionDetail siteVersion)
			:base(siteVersion)
		{

		}

        /// <summary>
        /// A permission row is kept when its description is assigned to at least one user who owns
        /// content in a listed folder. The folder list is tested on the join to content_folder_tbl,
        /// so content whose folder has no row in that table does not count, even if
        /// content.folder_id is listed.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
            {
                // Each exists stops at the first matching row, so a user who owns many content
                // items in the folders does not multiply the permission rows returned. Any number
                // of qualifying users still yields the permission row once.
                return selectStatement + @" where exists (select 'x' from Permission_Desc_tracking pd where pd.entry_id = t.permission_id and exists
                                                        (select 'x' from user_permission_tracking up where up.entry_id = pd.entry_id and exists 
                                                            (select 'x' from users_tracking usr  
                                                                inner join content_tracking con on con.user_id = usr.user_id
                                                                inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                                                    cf.folder_id in (" + folderIdFilter + @")
                                                                WHERE up.user_id = usr.user_id
                                                            )
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            return selectStatement + @" where exists (select 'x' from Permission_Desc pd where pd.entry_id = c.permission_id and exists
                                                        (select 'x' from user_permission up where up.entry_id = pd.entry_id and exists 
                                                            (select 'x' from users usr  
                                                                inner join content con on con.user_id = usr.user_id
                                                                inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                                                    cf.folder_id in (" + folderIdFilter + @")
                                                                WHERE up.user_id = usr.user_id
                                                            )
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Uses the same three-level chain as the folder query. The innermost level filters content
        /// through ContentSyncFilter on alias con with the template's id-and-language clause, so
        /// only owners of the selected content items count.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
			if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
            {
                // Content is joined to users by owner user_id alone. The ContentSyncFilter text
                // follows an and, so it has to be a complete boolean expression over con for the
                // statement to parse.
                return selectStatement + @" where exists (select 'x' from Permission_Desc_tracking pd 
                                                        where pd.entry_id = t.permission_id and exists
                                                            (select 'x' from user_permission_tracking up 
                                                                where up.entry_id = pd.entry_id and exists 
                                                                    (select 'x' from users_tracking usr inner join content_tracking con on con.user_id = usr.user_id
                                                                        WHERE up.user_id = usr.user_id and
                                                                        " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                                    )
                                                            )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            return selectStatement + @" where exists (select 'x' from Permission_Desc pd 
                                                        where pd.entry_id = c.permission_id and exists
                                                            (select 'x' from user_permission up 
                                                                where up.entry_id = pd.entry_id and exists 
                                                                    (select 'x' from users usr inner join content con on con.user_id = usr.user_id
                                                                        WHERE up.user_id = usr.user_id and
                                                                        " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                                    )
                                                            )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");

        }

		/// <summary>
		/// In user scope the description chain is dropped. A permission row qualifies when its
		/// user_id is one of the listed users and that user exists in the users table chosen by the
		/// version check; for example, "2,9" gives usr.user_id in (2,9).
		/// </summary>
		public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
		{
			if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
			{
                return selectStatement + @" where exists (select 'x' from users_tracking usr  
                                                         where t.user_id = usr.user_id  and
                                                         usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
			}
            return selectStatement + @" where exists (select 'x' from users usr  
                                                         where c.user_id = usr.user_id  and
                                                         usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
		}
    }
}
