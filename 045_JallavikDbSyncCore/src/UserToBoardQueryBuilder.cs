/*
 * Builds filtered sync queries for rows linking users to boards, in folder, content and user
 * scopes. Every method appends a where clause to the caller's select and closes it with the
 * timestamp clause for alias t. The select must therefore alias the synced table as t and expose
 * board_id and user_id. A check of the site version against the Approval functionality picks the
 * *_tracking tables; if it fails, the plain tables are read. Folder and content queries walk from
 * the row's board to every user assigned to that board, and then to content those users own.
 */
using Jallavik.FileSync.Common;
using System;
using System.Linq;

namespace Jallavik.DbSync.Core
{
	[Serializable]
	[CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
	[QueryBuilderClass]
	public class UserToBoardQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUsersSyncQueryBuilder
	{
		public UserToBoardQueryBuilder(VersionDetail siteVersion)
			:base(siteVersion)
		{

		}

        /// <summary>
        /// A row survives when its board exists and any user linked to that board owns content in a
        /// listed folder. The row's own user_id is not compared here, so every member's link to
        /// such a board is selected, not only the content owner's.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
            {
                // Three nested exists tests do the walk. board_tbl confirms the board,
                // user_to_board lists its members, and users joined to content and
                // content_folder_tbl finds a member who owns content in the folders. For example,
                // folder filter "6" keeps all links to a board when any one member owns content in
                // folder 6.
                return selectStatement + @" where exists (select 'x' from board_tbl_tracking b where b.board_tbl_id = t.board_id and exists
                                                        (select 'x' from user_to_board_tracking utb where utb.board_id = b.board_tbl_id and exists 
                                                            (select 'x' from users_tracking usr
                                                                inner join content_tracking con on con.user_id = usr.user_id
                                                                inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                                                    cf.folder_id in (" + folderIdFilter + @")
                                                                where usr.user_id = utb.user_id
                                                            ) 
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            return selectStatement + @" where exists (select 'x' from board_tbl b where b.board_tbl_id = t.board_id and exists
                                                        (select 'x' from user_to_board utb where utb.board_id = b.board_tbl_id and exists 
                                                            (select 'x' from users usr
                                                                inner join content con on con.user_id = usr.user_id
                                                                inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                                                    cf.folder_id in (" + folderIdFilter + @")
                                                                where usr.user_id = utb.user_id
                                                            ) 
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Follows the same board-to-members walk as the folder query. The innermost content test
        /// is supplied by ContentSyncFilter on alias con with the template's id-and-language
        /// clause, and the three remaining arguments are passed as null.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
			if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from board_tbl_tracking b 
                                                        where b.board_tbl_id = t.board_id and exists
                                                            (select 'x' from user_to_board_tracking utb 
                                                                where utb.board_id = b.board_tbl_id and exists 
                                                                    (select 'x' from users_tracking usr
                                                                        inner join content_tracking con on con.user_id = usr.user_id
                                                                        where usr.user_id = utb.user_id and
                                                                        " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                                    ) 
                                                            )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            return selectStatement + @" where exists (select 'x' from board_tbl b 
                                                        where b.board_tbl_id = t.board_id and exists
                                                            (select 'x' from user_to_board utb 
                                                                where utb.board_id = b.board_tbl_id and exists 
                                                                    (select 'x' from users usr
                                                                        inner join content con on con.user_id = usr.user_id
                                                                        where usr.user_id = utb.user_id and
                                                                        " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                                    ) 
                                                            )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }
        /// <summary>
        /// In user scope the subquery is tied to the row itself. It needs three things: a
        /// user_to_board entry with the same user and board, a board row for that board, and a user
        /// whose id is in the list.
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
            {
                // The board join has only an on condition against t.board_id, so it acts as an
                // existence test for the board. If that board row is missing, the inner join
                // yields nothing and the link is not synced, even when the user is listed.
                return selectStatement + @" where exists (select 'x' from user_to_board_tracking bt
                                                        inner join users_tracking usr on bt.user_id = usr.user_id
                                                        inner join board_tbl_tracking b on b.board_tbl_id = t.board_id
                                                        where bt.user_id = t.user_id and bt.board_id = t.board_id and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            return selectStatement + @" where exists (select 'x' from user_to_board bt
                                                        inner join users usr on bt.user_id = usr.user_id
                                                        inner join board_tbl b on b.board_tbl_id = t.board_id
                                                        where bt.user_id = t.user_id and bt.board_id = t.board_id and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }
    }
}
