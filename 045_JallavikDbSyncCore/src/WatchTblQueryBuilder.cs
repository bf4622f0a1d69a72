/*
 * Builds filtered sync queries for watch rows in folder, content, user-generated-content and user
 * scopes. Each method appends an exists clause over users, joined to content where needed, to the
 * caller's select, and ends with the timestamp clause for alias t. When the site version is
 * compatible with Approval the *_tracking tables are read; otherwise the plain tables are read.
 * Folder and content scopes select a watch by content its user owns, and no watch column other
 * than user_id is tested.
 */
using Jallavik.FileSync.Common;
using System;
using System.Linq;

namespace Jallavik.DbSync.Core
{
	[Serializable]
	[CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
	[QueryBuilderClass]
	public class WatchTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUserGeneratedContentSyncQueryBuilder, IUsersSyncQueryBuilder
	{
		public WatchTblQueryBuilder(VersionDetail siteVersion)
			: base(siteVersion)
		{
		}

        /// <summary>
        /// A watch is kept when its user owns content in a listed folder. For example, "8,9" keeps
        /// every watch of a user who owns content in folder 9.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
            {
                // The content must also have a folder row in content_folder_tbl, because the
                // folder list sits on the join to that table rather than on content.folder_id.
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
                                                        where usr.user_id = c.user_id 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Uses the same user-to-content walk, but the content is chosen by ContentSyncFilter for
        /// alias con with the template's id-and-language clause instead of a folder list.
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
                                                        where usr.user_id = c.user_id and
                                                        " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Takes no id list: every watch whose user exists in the chosen users table is selected,
        /// limited only by the timestamp clause.
        /// </summary>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from users_tracking usr
                                                      where usr.user_id = t.user_id)
                                        and " + TimestampFilterClause.Generate("t");
            }
            return selectStatement + @" where exists (select 'x' from users usr
                                                      where usr.user_id = c.user_id)
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// A watch qualifies when its user is listed and exists in the chosen users table; for
        /// example, "4" gives usr.user_id in (4).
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
                                                        where usr.user_id = c.user_id and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }
    }
}
