/*
 * Appends filter text to a caller's select statement so folder flag rows are synchronized only for
 * requested folders, or for folders holding content that passes the content sync filter. Both
 * methods choose between *_tracking and plain tables with the same site-version compatibility
 * check, and both end with the timestamp condition for alias t.
 */
using System;

using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [Serializable, QueryBuilderClass, CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class FolderFlagTblQueryBuilder: BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public FolderFlagTblQueryBuilder(VersionDetail siteVersion): base(siteVersion)
        { }

        /// <summary>
        /// Keeps rows whose folder_id is both in the supplied list and present in the content
        /// folder table. folderIdFilter is spliced verbatim, so "3,9" gives "cf.folder_id in
        /// (3,9)"; the caller must pass a non-empty SQL list.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // The result of this test decides whether the folder lookup reads
            // content_folder_tbl_tracking or content_folder_tbl.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.SyncServicesEng41985, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from content_folder_tbl_tracking cf 
                                                        where cf.folder_id in (" + folderIdFilter + @")
                                                        and cf.folder_id = t.folder_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from content_folder_tbl cf 
                                                        where cf.folder_id in (" + folderIdFilter + @")
                                                        and cf.folder_id = t.folder_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Uses nested exists: the row's folder must exist and contain at least one content item
        /// accepted by ContentSyncFilter under alias con. A folder whose content all fails the
        /// filter contributes no flag rows, even though the folder itself exists.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.SyncServicesEng41985, Version.SiteVersion))
            {
                // Tracking form: both the folder and its content are looked up in tracking tables.
                return selectStatement + @" where exists (select 'x' from content_folder_tbl_tracking cf 
                                                         where cf.folder_id = t.folder_id and exists
                                                             (select 'x' from content_tracking con where con.folder_id = cf.folder_id and
                                                                " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                             )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Plain form of the same nested test over content_folder_tbl and content.
                return selectStatement + @" where exists (select 'x' from content_folder_tbl cf 
                                                         where cf.folder_id = t.folder_id and exists
                                                             (select 'x' from content con where con.folder_id = cf.folder_id and
                                                                " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                             )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
