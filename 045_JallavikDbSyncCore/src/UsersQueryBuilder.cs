/*
 * Builds filtered sync queries for user rows in folder, content, user and group scopes. Each
 * method appends a where clause to the caller's select and closes it with the timestamp clause for
 * alias t. Folder, content and group scopes check the site version against the Approval
 * functionality to choose the *_tracking tables over the plain ones; user scope reads no other
 * table. A user is selected for folder or content sync as the owner of matching content, and for
 * group sync as a member of a listed group.
 */
using Jallavik.FileSync.Common;
using System.Data.SqlClient;
using System;

namespace Jallavik.DbSync.Core
{
	[Serializable]
	[CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
	[QueryBuilderClass]
	public class UsersQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUsersSyncQueryBuilder, IGroupsSyncQueryBuilder
	{
		public UsersQueryBuilder(VersionDetail siteVersion)
			: base(siteVersion)
		{
		}

        /// <summary>
        /// Selects users who own at least one content item in a listed folder that also has a
        /// content_folder_tbl row. For example, "5" picks every owner of content in folder 5.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from content_tracking con
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        WHERE con.user_id = t.user_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            return selectStatement + @" where exists (select 'x' from content con
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        WHERE con.user_id = t.user_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Combines the owner test with the ContentSyncFilter clause for alias con, built from the
        /// template's id-and-language clause. Only owners of the selected items qualify, and an
        /// owner of many such items is still returned once.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
			if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
			{
                return selectStatement + @" where exists (select 'x' from content_tracking con WHERE con.user_id = t.user_id and 
                                                      " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @"
                                                )
                                        and " + TimestampFilterClause.Generate("t");
            }
            return selectStatement + @" where exists (select 'x' from content con WHERE con.user_id = t.user_id and 
                                                      " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @"					
                                                )
                                        and " + TimestampFilterClause.Generate("t");
        }

		/// <summary>
		/// Tests the user row's id directly against the list, so no existence check against another
		/// table is needed and no version branch applies. For example, "1,3" gives t.user_id in
		/// (1,3).
		/// </summary>
		public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
		{
			return selectStatement + @" where t.user_id in (" + userIdFilter + @") 
                                        and " + TimestampFilterClause.Generate("t");
		}

        /// <summary>
        /// A user qualifies when a membership row places them in any listed group. Several
        /// memberships still return the user once, since exists only tests presence.
        /// </summary>
        public string GenerateGroupsSyncQuery(string selectStatement, string groupIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from user_to_group_tbl_tracking utg 
                                                        where utg.usergroup_id in (" + groupIdFilter + @")
                                                        and utg.user_id = t.user_id
                                                     ) 
                                        and " + TimestampFilterClause.Generate("t");
            }
            return selectStatement + @" where exists (select 'x' from user_to_group_tbl utg 
                                                        where utg.usergroup_id in (" + groupIdFilter + @")
                                                        and utg.user_id = t.user_id
                                                     ) 
                                        and " + TimestampFilterClause.Generate("t");
        }
    }
}
