/*
 * Appends where text to a caller-supplied select over library-folder rows (alias t), filtering by
 * a folder id list or by content, with the TimestampFilterClause condition on t ANDed in. Both
 * methods pick their text with the site version check held by the base class.
 */
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [System.SerializableAttribute()]
    [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    [Jallavik.DbSync.Core.QueryBuilderClassAttribute()]
    public class LibraryFolderTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public LibraryFolderTblQueryBuilder(VersionDetail siteVersion)
            : base(siteVersion)
        {
        }

        /// <summary>
        /// Sites that pass the check filter on t.folder_id; the others filter on t.sync_folder_id.
        /// {1} is the timestamp condition and {0} the folder list, which must be a non-empty,
        /// comma-separated list.
        /// </summary>
        [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.DbSyncContentLanguages, this.Version.SiteVersion))
            {
                return selectStatement + string.Format(@" where {1} and t.folder_id IN ({0})", folderIdFilter, TimestampFilterClause.Generate("t"));
            }

            return selectStatement + string.Format(@" where {1} and t.sync_folder_id IN ({0})", folderIdFilter, TimestampFilterClause.Generate("t"));
        }

        /// <summary>
        /// Keeps rows whose folder contains at least one content item that satisfies the condition
        /// generated from template. In the first text both lookups read tracking tables and compare
        /// with alias t.
        /// </summary>
        [ImplementedForAttribute("8.6+_Packages_ForJalvavia")]
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.DbSyncContentLanguages, this.Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from content_folder_tbl_tracking cf 
                                                        where cf.folder_id = t.folder_id and exists 
                                                            (select 'x' from content_tracking con 
                                                                where con.folder_id = cf.folder_id and
                                                                " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                            )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // This text compares with alias c through content_folder_tbl and content, so the
            // caller's select must define c as well as t.
            return selectStatement + @" where exists (select 'x' from content_folder_tbl cf 
                                                        where cf.folder_id = c.folder_id and exists 
                                                            (select 'x' from content con 
                                                                where con.folder_id = cf.folder_id and
                                                                " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                            )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

    }
}
