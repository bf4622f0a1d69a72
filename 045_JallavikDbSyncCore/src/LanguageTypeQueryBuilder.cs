/*
 * Appends filter text to a caller's select statement to choose language rows. A language is kept
 * only when some content item, in the requested folders or passing the content sync filter, has
 * content_language equal to the row's language_id. Both methods pick tracking or plain tables from
 * the same site-version compatibility check and end with the timestamp condition for alias t.
 */
using System;

using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [Serializable, QueryBuilderClass, CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class LanguageTypeQueryBuilder: BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public LanguageTypeQueryBuilder(VersionDetail siteVersion): base(siteVersion)
        { }

        /// <summary>
        /// Keeps a language when at least one content item in a listed folder uses it. The folder
        /// list sits in the join condition to the content folder table, so content elsewhere does
        /// not count, and languages unused in those folders are skipped.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.SyncServicesEng41985, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from content_tracking con 
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                        cf.folder_id in (" + folderIdFilter + @") where con.content_language = t.language_id 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from content con 
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                        cf.folder_id in (" + folderIdFilter + @") where con.content_language = t.language_id 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Keeps a language when some content item with that language passes the filter generated
        /// for alias con; the language match and the filter share the subquery's where clause.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.SyncServicesEng41985, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from content_tracking con 
                                                         where con.content_language = t.language_id and 
                                                         " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @"
                                                    )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from content con 
                                                         where con.content_language = t.language_id and 
                                                         " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @"
                                                    )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
