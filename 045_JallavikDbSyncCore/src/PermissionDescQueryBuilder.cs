/*
 * Builds folder and content sync queries for a permission description table by appending a WHERE
 * clause to a caller-supplied select aliased t. A row of t is matched to user permission rows
 * through entry_id. Each query then requires a nested EXISTS that ties a user on one of those
 * permission rows to content meeting the folder list or content filter. Both methods choose the
 * *_tracking tables or the base tables by the ShadowTable compatibility check on
 * Version.SiteVersion. Both end with the TimestampFilterClause condition for t.
 */
using Jallavik.FileSync.Common;
using System;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// PermissionDescQueryBuilder class
    /// </summary>
    [Serializable]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    [QueryBuilderClass]
    public class PermissionDescQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public PermissionDescQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }

        /// <summary>
        /// Keeps a permission entry if its user owns content in the given folders. The inner EXISTS
        /// refers back to up.user_id, so only that user's content counts.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // Both branches build the same two-level EXISTS; only the table names differ.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ShadowTable, Version.SiteVersion))
            {
                // The outer EXISTS keeps each row of t once even when many permission rows share
                // its entry_id. folderIdFilter goes verbatim into IN (...), so an empty value
                // gives invalid SQL.
                return selectStatement + @" where exists (select 'x' from user_permission_tracking up where up.entry_id = t.entry_id and exists 
                                                        (select 'x' from users_tracking usr  
                                                            inner join content_tracking con on con.user_id = usr.user_id
                                                            inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                            cf.folder_id in (" + folderIdFilter + @")
                                                            WHERE up.user_id = usr.user_id
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // The base-table form correlates only through t and up, so the select needs alias t
            // alone.
            return selectStatement + @" where exists (select 'x' from user_permission up where up.entry_id = t.entry_id and exists 
                                                        (select 'x' from users usr  
                                                            inner join content con on con.user_id = usr.user_id
                                                            inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                            cf.folder_id in (" + folderIdFilter + @")
                                                            WHERE up.user_id = usr.user_id
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// As in the folder query, here the inner EXISTS is tied to up.user_id, so only entries
        /// whose user owns matching content qualify.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // The condition from ContentSyncFilter is built for alias con and joined with "and",
            // so it must form a complete expression on the content rows.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ShadowTable, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from user_permission_tracking up 
                                                      where up.entry_id = t.entry_id and exists 
                                                            (select 'x' from users_tracking usr  
                                                             inner join content_tracking con on con.user_id = usr.user_id
                                                             WHERE up.user_id = usr.user_id and
                                                                " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @"
                                                            )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            // Same two-level test against user_permission, users and content.
            return selectStatement + @" where exists (select 'x' from user_permission up 
                                                      where up.entry_id = t.entry_id and exists 
                                                            (select 'x' from users usr  
                                                             inner join content con on con.user_id = usr.user_id
                                                             WHERE up.user_id = usr.user_id and
                                                                " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @"
                                                            )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }
    }
}
