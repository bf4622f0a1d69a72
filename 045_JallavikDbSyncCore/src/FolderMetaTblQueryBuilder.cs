/*
 * Appends filter text to a caller's select statement so that folder metadata rows are picked
 * either by an explicit folder list or by folders that contain content passing the content sync
 * filter. Each method picks tracking or plain tables from the same site-version compatibility
 * check and ends with the timestamp condition for alias t. Rows are tied to folders only through
 * their folder_id column.
 */
using System;

using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [Serializable, QueryBuilderClass, CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class FolderMetaTblQueryBuilder: BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public FolderMetaTblQueryBuilder(VersionDetail siteVersion): base(siteVersion)
        { }

        /// <summary>
        /// A row qualifies when its folder_id appears in the supplied list and exists in the
        /// content folder table; the list is inserted verbatim between the parentheses, so "5"
        /// yields "cf.folder_id in (5)" and the text must be a non-empty SQL list.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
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
        /// Two nested exists levels: the row's folder must exist, and at least one content item in
        /// that folder must satisfy the filter generated for alias con from the template's
        /// id-and-language clause.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.SyncServicesEng41985, Version.SiteVersion))
            {
                // Tracking form reads folders from content_folder_tbl_tracking and content from
                // content_tracking.
                return selectStatement + @" where exists (select 'x' from content_folder_tbl_tracking cf 
                                                        where cf.folder_id = t.folder_id and exists
                                                        (select 'x' from content_tracking con 
                                                            where con.folder_id = cf.folder_id and
                                                            " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Plain form reads content_folder_tbl and content with the same nesting.
                return selectStatement + @" where exists (select 'x' from content_folder_tbl cf 
                                                        where cf.folder_id = t.folder_id and exists
                                                        (select 'x' from content con 
                                                            where con.folder_id = cf.folder_id and
                                                            " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
