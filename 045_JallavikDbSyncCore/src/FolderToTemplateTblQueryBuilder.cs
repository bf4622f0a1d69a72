/*
 * Appends where text to a caller-supplied select over folder-to-template rows, keeping rows by
 * selected folders or by selected content, then ANDs the TimestampFilterClause condition on alias
 * t. Both methods switch on the site version check. One text uses content_folder_tbl_tracking and
 * correlates to t; the other uses content_folder_tbl and correlates to c.
 */
using Jallavik.FileSync.Common;
using Jallavik.DbSync.Core;

namespace Jallavik.DbSync.Core
{
    [System.SerializableAttribute()]
    [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    [Jallavik.DbSync.Core.QueryBuilderClassAttribute()]
    public class FolderToTemplateTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public FolderToTemplateTblQueryBuilder(VersionDetail siteVersion)
            : base(siteVersion)
        {
        }

        /// <summary>
        /// A row is kept when its folder_id is in folderIdFilter and also exists in the folder
        /// table, so listed ids missing from that table select nothing. folderIdFilter must be a
        /// non-empty, comma-separated list because it is placed verbatim inside IN (...).
        /// </summary>
        [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.DbSyncContentLanguages, this.Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from content_folder_tbl_tracking cf
                                                        where cf.folder_id IN (" + folderIdFilter + @") and 
                                                              t.folder_id = cf.folder_id
                                                    )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // The caller's select must define outer alias c for this text, while t is still needed
            // for the timestamp condition.
            return selectStatement + @" where exists (select 'x' from content_folder_tbl cf
                                                        where cf.folder_id IN (" + folderIdFilter + @") and 
                                                              c.folder_id = cf.folder_id
                                                    )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Keeps a row when at least one content item in its folder satisfies the condition
        /// generated from template. That condition follows "and" in the inner join's on clause, so
        /// it must be a plain boolean expression on alias con.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.DbSyncContentLanguages, this.Version.SiteVersion))
            {
                // Even in this branch the join reads the base content table, not content_tracking;
                // only the folder table comes from the tracking family.
                return selectStatement + @" where exists (select 'x' from content_folder_tbl_tracking cf
                                                        inner join content con on con.folder_id = cf.folder_id and
                                                        " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                        where t.folder_id = cf.folder_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement + @" where exists (select 'x' from content_folder_tbl cf
                                                        inner join content con on con.folder_id = cf.folder_id and
                                                        " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                        where c.folder_id = cf.folder_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

    }
}
