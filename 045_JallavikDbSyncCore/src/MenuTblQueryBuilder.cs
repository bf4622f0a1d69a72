/*
 * Chooses menu rows for five kinds of sync: folder, content, user-generated content, user and
 * menu. Each method appends " where ..." to the caller's select statement; the leading space keeps
 * "where" apart from that statement's last token. Each method ends with an AND of the clause
 * TimestampFilterClause.Generate makes for alias t. Menus are matched per language, since the
 * folder and content filters compare t.content_language with the entry's content_language. When
 * the LocalizationTracking check passes, the _tracking tables are read; otherwise the base tables
 * are read.
 */
namespace Jallavik.DbSync.Core
{
    using System;
    using Jallavik.FileSync.Common;

    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class MenuTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUserGeneratedContentSyncQueryBuilder, IUsersSyncQueryBuilder, IMenuSyncQueryBuilder
    {
        public MenuTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion) { }

        /// <summary>
        /// A menu is kept when one of its own entries of item_type 1 in the same language refers to
        /// content in a chosen folder. The join matches that entry's item_id to content_id.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // Trace: menu 6 in language 2 is kept when menu_to_item_tbl_tracking has an entry with
            // mnu_id 6, content_language 2 and item_type 1. That entry's item_id must be content
            // in language 2 with a folder_id listed in folderIdFilter, such as "3,7". The same
            // menu in language 3 is judged separately, by its own entries.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement +
                                      @" where exists (select 'x' from menu_to_item_tbl_tracking mi
                                                        inner join content_tracking con on con.content_id = mi.item_id and 
                                                                                  con.content_language = mi.content_language
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where t.mnu_id = mi.mnu_id and 
                                                              t.content_language = mi.content_language and 
                                                              mi.item_type = 1
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // An entry whose content row or folder row is missing fails the inner joins, so it
            // cannot keep the menu.
            return selectStatement +
                                        @" where exists (select 'x' from menu_to_item_tbl mi
                                                        inner join content con on con.content_id = mi.item_id and 
                                                                                  con.content_language = mi.content_language
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where t.mnu_id = mi.mnu_id and 
                                                              t.content_language = mi.content_language and 
                                                              mi.item_type = 1
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Here the id and language clause is applied to the menu entry's "item_id" column. Entries of
        /// any item_type other than 1 never match.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // No content table is joined here, so a menu is kept on its entry alone, without
            // checking that the entry's content row exists. The generator gets alias mi, item_id
            // as the id column and null for the language column.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement +
                                @" where exists (select 'x' from menu_to_item_tbl_tracking mi
                                                      where t.mnu_id = mi.mnu_id and 
                                                            t.content_language = mi.content_language and 
                                                            mi.item_type = 1 and
                                                            " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("mi", template.GetIdAndLangClause(), "item_id", null, null) + @"
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // Same test, reading menu_to_item_tbl.
            return selectStatement +
                                    @" where exists (select 'x' from menu_to_item_tbl mi
                                                      where t.mnu_id = mi.mnu_id and 
                                                            t.content_language = mi.content_language and 
                                                            mi.item_type = 1 and
                                                            " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("mi", template.GetIdAndLangClause(), "item_id", null, null) + @"
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Keeps any menu whose user_id matches a user row. No user list and no content test apply.
        /// </summary>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement +
                           @" where exists (select 'x' from users_tracking usr
                                                      where usr.user_id = t.user_id)
                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement +
                                    @" where exists (select 'x' from users usr
                                                      where usr.user_id = c.user_id)
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// With userIdFilter "12,40", only menus owned by user 12 or 40 are returned, and only if
        /// that user row exists.
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement +
                                @" where exists (select 'x' from users_tracking usr
                                                        where usr.user_id = t.user_id and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement +
                                    @" where exists (select 'x' from users usr
                                                        where usr.user_id = c.user_id and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// The IN test reads t.ancestor_id, a column of the outer row, so the subquery only checks
        /// that menu_tbl_tracking holds a row with the same mnu_id. With menuIdFilter "5", every
        /// menu row whose ancestor_id is 5 passes the EXISTS. The SQL line comment after "where"
        /// ends at the newline inside the verbatim string. Joining those lines into one would
        /// comment out the EXISTS test.
        /// </summary>
        public string GenerateMenuSyncQuery(string selectStatement, string menuIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement +
                                       @" where -- Get SubMenus/items of selected Menus
                                              exists (select 'x' from menu_tbl_tracking mit
                                                        where mit.mnu_id = t.mnu_id
                                                        and t.ancestor_id IN (" + menuIdFilter + @") 
                                                     )	 
                                        and " + TimestampFilterClause.Generate("t");
            }

            // Reads menu_tbl in place of menu_tbl_tracking; the same newline rule applies to the
            // "--" comment.
            return selectStatement +
                                   @" where -- Get SubMenus/items of selected Menus
                                              exists (select 'x' from menu_tbl mit
                                                        where mit.mnu_id = t.mnu_id
                                                        and c.ancestor_id IN (" + menuIdFilter + @") 
                                                     )	 
                                        and " + TimestampFilterClause.Generate("t");
        }
    }
}
