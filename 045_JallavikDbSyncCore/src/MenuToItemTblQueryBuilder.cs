/*
 * Selects menu entry rows. The folder and content filters go from the entry to content by item_id
 * and content_language. The user filters go from the entry to its menu by mnu_id and language,
 * then to the menu's owner. The menu filter goes from the entry's mnu_id to menus whose
 * ancestor_id is listed. When the LocalizationTracking check passes, the _tracking tables are
 * read; otherwise the base tables are read. Every method ends with an AND of the clause
 * TimestampFilterClause.Generate builds for alias t.
 */
namespace Jallavik.DbSync.Core
{
    using System;
    using Jallavik.DbSync.Core;
    using Jallavik.FileSync.Common;

    /// <summary>
    /// Builds the row filters for menu entries. An entry of item_type 1 points at content through
    /// its item_id and content_language.
    /// </summary>
    [Serializable]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    [QueryBuilderClass]
    public class MenuToItemTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUserGeneratedContentSyncQueryBuilder, IUsersSyncQueryBuilder, IMenuSyncQueryBuilder
    {
        public MenuToItemTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion) { }

        /// <summary>
        /// Keeps an entry of item_type 1 whose item_id and language name content in one of the chosen
        /// folders. Entries of other types are never returned by this filter.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // Trace: an entry with item_id 42, content_language 2 and item_type 1 is kept when
            // content 42 in language 2 lies in a folder listed in folderIdFilter, such as "3,7".
            // The "--" text starts an SQL line comment that ends at the newline in the verbatim
            // string. That newline must stay, so the closing parenthesis on the next line still
            // counts.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement +
                                       @" where exists (select 'x' from content_tracking con
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where t.item_id = con.content_id and 
                                                              t.content_language = con.content_language and 
                                                              t.item_type = 1 --APP RI w/type
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // Same test, over content and content_folder_tbl.
            return selectStatement +
                                @" where exists (select 'x' from content con
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where c.item_id = con.content_id and 
                                                              t.content_language = con.content_language and 
                                                              c.item_type = 1 --APP RI w/type
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// The generated filter for alias con, with no column names passed, is an extra condition
        /// on the content row the entry points at. The "--" comment comes just before the
        /// concatenated filter, and the newline after it is what keeps that filter from being
        /// commented out.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement +
                                @" where exists (select 'x' from content_tracking con
                                                        where t.item_id = con.content_id and 
                                                              t.content_language = con.content_language and 
                                                              t.item_type = 1 and --APP RI w/type
                                                              " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                      )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // Reads content in place of content_tracking; the same line-comment rule holds.
            return selectStatement +
                           @" where exists (select 'x' from content con
                                                        where c.item_id = con.content_id and 
                                                              t.content_language = con.content_language and 
                                                              c.item_type = 1 and --APP RI w/type
                                                              " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                      )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// An entry is kept when its menu, in the same language, has a user_id matching a user row.
        /// No user list applies. item_type is not tested here, so entries of every type can pass.
        /// </summary>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement +
                                @" where exists (select 'x' from menu_tbl_tracking m 
                                                      inner join users_tracking usr on usr.user_id = m.user_id
                                                      where m.mnu_id = t.mnu_id and m.content_language = t.content_language)
                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement +
                                @" where exists (select 'x' from menu_tbl m 
                                                      inner join users usr on usr.user_id = m.user_id
                                                      where m.mnu_id = c.mnu_id and m.content_language = c.content_language)
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Trace: with userIdFilter "12", an entry of menu 6 in language 2 is kept when menu 6 in
        /// language 2 belongs to user 12 and that user row exists.
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement +
                              @" where exists (select 'x' from menu_tbl_tracking m 
                                                        inner join users_tracking usr on usr.user_id = m.user_id
                                                        where m.mnu_id = t.mnu_id and m.content_language = t.content_language and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement +
                            @" where exists (select 'x' from menu_tbl m 
                                                        inner join users usr on usr.user_id = m.user_id
                                                        where m.mnu_id = c.mnu_id and m.content_language = c.content_language and
                                                        usr.user_id in (" + userIdFilter + @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Trace: with menuIdFilter "5", the subquery lists every menu whose ancestor_id is 5, say
        /// 8 and 9. Each entry of menu 8 or 9 is then returned in any language, since
        /// content_language is not compared here.
        /// </summary>
        public string GenerateMenuSyncQuery(string selectStatement, string menuIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement +
                                       @" where (t.mnu_id IN (select mnu_id from menu_tbl_tracking where ancestor_id IN (" + menuIdFilter + @"))) and " +
                                       TimestampFilterClause.Generate("t");
            }

            // Reads menu_tbl for the ancestor lookup.
            return selectStatement +
                                    @" where (c.mnu_id IN (select mnu_id from menu_tbl where ancestor_id IN (" + menuIdFilter + @"))) and " +
                                    TimestampFilterClause.Generate("t");
        }
    }
}
