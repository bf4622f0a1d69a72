namespace Jallavik.DbSync.Core
{
    using System;
    using global::Jallavik.FileSync.Common;

    /// <summary>
    /// Query builder used for syncing contentmeta_tbl.
    /// </summary>
    [Serializable]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    [QueryBuilderClass]
    public class ContentMetaTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ContentMetaTblQueryBuilder"/> class.
        /// </summary>
        /// <param name="siteVersion">The site version.</param>
        public ContentMetaTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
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
            // Both branches use content_tracking t2 for sync_folder_id and the @sync_min_timestamp
            // bound. They differ only in the left side of the right join.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                // The right join keeps every t2 row, so only the t2 conditions narrow the set. The
                // derived table d then restricts meta rows to content changed after
                // @sync_min_timestamp in the listed folders. A content item that changed several
                // times adds one join match per change.
                return selectStatement
                       + $@" join (select t2.content_id,t2.content_language from content_tracking c2 right join content_tracking t2 on (c2.content_id=t2.content_id and c2.content_language=t2.content_language) where t2.sync_row_timestamp > @sync_min_timestamp and t2.sync_folder_id IN ({folderIdFilter}))d on (t.content_id=d.content_id and t.content_language=d.content_language) 
                            WHERE {TimestampFilterClause.Generate("t")}";
            }
            else
            {
                // The caller must bind @sync_min_timestamp, because this query refers to it
                // directly, separately from TimestampFilterClause.
                return selectStatement
                   + $@" join (select t2.content_id,t2.content_language from content c2 right join content_tracking t2 on (c2.content_id=t2.content_id and c2.content_language=t2.content_language) where t2.sync_row_timestamp > @sync_min_timestamp and t2.sync_folder_id IN ({folderIdFilter}))d on (t.content_id=d.content_id and t.content_language=d.content_language) 
                            WHERE {TimestampFilterClause.Generate("t")}";
            }
        }

        /// <summary>
        /// Generates a query for content sync
        /// </summary>
        /// <param name="selectStatement">The select statement for the base query</param>
        /// <param name="template">The content sync filter template</param>
        /// <returns>
        /// The select statement.
        /// </returns>
        [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // Meta rows carry content_id and content_language themselves, so the content clause
            // applies straight to "t".
            return selectStatement + " WHERE " + ContentSyncFilter.GetInstance().Generate("t", template.GetIdAndLangClause())
                   + @" and "
                   + TimestampFilterClause.Generate("t");
        }
    }
}
