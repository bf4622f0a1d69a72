namespace Jallavik.DbSync.Core
{
    using System;

    using global::Jallavik.FileSync.Common;

    /// <summary>
    /// Query builder used for syncing assetrevision_tbl
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    public class AssetRevisionTableQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AssetRevisionTableQueryBuilder"/> class.
        /// </summary>
        /// <param name="siteVersion">The site version.</param>
        public AssetRevisionTableQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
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
            // Asset revisions are linked through t.assetid, which is a different column name from
            // assetdata_tbl's t.id.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                // A revision is kept when its asset belongs to content in one of the listed
                // folders. folderIdFilter must be a raw id list.
                return selectStatement + $" WHERE {TimestampFilterClause.Generate("t")} and t.assetid in (select asset_id from content_tracking c2 where c2.folder_id IN ({folderIdFilter}) )";
            }
            else
            {
                // This is the non-tracking form, reading the live content table for the asset ids.
                return selectStatement + $" WHERE {TimestampFilterClause.Generate("t")} and c.assetid in (select asset_id from content c2 where c2.folder_id IN ({folderIdFilter}) )";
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
            // The id/language clause filters the content rows (alias "c2") that supply asset ids.
            // It does not filter the revisions directly.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                // The IN form keeps each revision once, however many content rows point to its
                // asset.
                return selectStatement + " WHERE " + TimestampFilterClause.Generate("t") + " and t.assetid in (select asset_id from content_tracking c2 where " + ContentSyncFilter.GetInstance().Generate("c2", template.GetIdAndLangClause())+ ")";
            }
            else
            {
                // This is the live-table variant of the same asset lookup.
                return selectStatement + " WHERE " + TimestampFilterClause.Generate("t") + " and c.assetid in (select asset_id from content c2 where "+ContentSyncFilter.GetInstance().Generate("c2", template.GetIdAndLangClause())+")";
            }
        }
    }
}
