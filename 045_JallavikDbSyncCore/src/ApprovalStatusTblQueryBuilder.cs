namespace Jallavik.DbSync.Core
{
    using System;

    using global::Jallavik.FileSync.Common;

    /// <summary>
    /// Query builder used for syncing approval_status_tbl
    /// </summary>
    [Serializable]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    [QueryBuilderClass]
    public class ApprovalStatusTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ApprovalStatusTblQueryBuilder"/> class.
        /// </summary>
        /// <param name="siteVersion">The site version.</param>
        public ApprovalStatusTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        {
        }

        /// <summary>
        /// Used for generating query for folder sync
        /// </summary>
        /// <param name="selectStatement">Query that needs to be extended.</param>
        /// <param name="folderIdFilter">Additional where clause</param>
        /// <returns>
        /// The select statement.
        /// </returns>
        [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // On sites with tracking, rows are matched by content_tracking.folder_id. The other
            // branch also reads content_tracking but matches on sync_folder_id.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                // The join inside the ON clause keeps only approval rows whose content (same id
                // and language) sits in one of the listed folders. folderIdFilter is pasted into
                // IN (...) unchanged.
                return selectStatement
                       + $@" join content_tracking c2 on (c2.content_id=t.content_id and c2.content_language=t.content_language and c2.folder_id IN ({folderIdFilter})) 
                            WHERE  {TimestampFilterClause.Generate("t")}";
            }
            else
            {
                return selectStatement
                   + $@" join content_tracking c2 on (c2.content_id=t.content_id and c2.content_language=t.content_language and c2.sync_folder_id IN ({folderIdFilter})) 
                            WHERE  {TimestampFilterClause.Generate("t")}";
            }
        }

        /// <summary>
        /// Generates a query for content sync
        /// </summary>
        /// <param name="selectStatement">The select statement for the base query</param>
        /// <param name="template">The content sync filter template</param>
        /// <returns>The select statement.</returns>
        [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // The caller's select must not already contain a WHERE clause, because one is appended
            // here.
            return selectStatement + " WHERE " + ContentSyncFilter.GetInstance().Generate("t", template.GetIdAndLangClause())
                   + @" and "
                   + TimestampFilterClause.Generate("t");
        }
    }
}
