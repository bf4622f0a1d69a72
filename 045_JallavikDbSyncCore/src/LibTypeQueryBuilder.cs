/*
 * Appends filter text to a caller's select statement to choose library type rows. A type is kept
 * when at least one library item of that type qualifies, by the folder of its content or by the
 * content sync filter. Both methods pick tracking or plain tables from the same site-version
 * compatibility check and end with the timestamp condition for alias t.
 */
using System;

using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [Serializable, CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia), QueryBuilderClass]
    public class LibTypeQueryBuilder: BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public LibTypeQueryBuilder(VersionDetail siteVersion): base(siteVersion)
        { }

        /// <summary>
        /// Walks from library items of the row's libtype_id to their content, matched on both
        /// content id and language, and then to the content folder table restricted to the listed
        /// folders. One qualifying library item is enough to keep the type.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.SyncServicesEng41985, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from library_tracking lib
                                                        inner join content_tracking con on con.content_id = lib.content_id and con.content_language = lib.content_language
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                        cf.folder_id in (" + folderIdFilter + @")
                                                        where lib.libtype_id = t.libtype_id 
                                                    )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from library lib
                                                        inner join content con on con.content_id = lib.content_id and con.content_language = lib.content_language
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                        cf.folder_id in (" + folderIdFilter + @")
                                                        where lib.libtype_id = t.libtype_id 
                                                    )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Generates the content sync filter for alias lib, so it is applied directly to the
        /// library item's own content id and language columns without joining content. A type is
        /// kept when some library item of that type passes the filter.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.SyncServicesEng41985, Version.SiteVersion))
            {
                // Tracking form reads library_tracking.
                return selectStatement + @" where exists (select 'x' from library_tracking lib 
                                                     where lib.libtype_id = t.libtype_id and 
                                                     " + ContentSyncFilter.GetInstance().Generate("lib", template.GetIdAndLangClause()) + @"
                                                )
                                       and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Plain form reads library with the same test.
                return selectStatement + @" where exists (select 'x' from library lib 
                                                     where lib.libtype_id = t.libtype_id and 
                                                     " + ContentSyncFilter.GetInstance().Generate("lib", template.GetIdAndLangClause()) + @"
                                                )
                                       and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
