namespace Jallavik.DbSync.Core
{
    using System;

    using global::Jallavik.FileSync.Common;

    /// <summary>
    /// Query builder used for syncing assetdata_tbl
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    public class AssetDataTableQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AssetDataTableQueryBuilder"/> class.
        /// </summary>
        /// <param name="siteVersion">The site version.</param>
        public AssetDataTableQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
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
            // assetdata_tbl is matched to content through t.id = content.asset_id, because content
            // sync needs an asset link to reach folders.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                // The IN subquery returns each asset only once, even when several content rows or
                // languages share that asset.
                return selectStatement + $" WHERE {TimestampFilterClause.Generate("t")} and t.id in (select asset_id from content_tracking c2 where c2.folder_id IN ({folderIdFilter}))";
            }
            else
            {
                // This is the same asset_id lookup against the live content table. folderIdFilter
                // is inserted unchanged.
                return selectStatement + $" WHERE {TimestampFilterClause.Generate("t")} and t.id in (select asset_id from content c2 where c2.folder_id IN ({folderIdFilter}))";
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
            // The content sync filter is generated against alias "c2", so that it applies to the
            // content rows in the subquery and not to asset rows.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                //// The JOIN to content_tracking is different because, assetdata_tbl don't have folder_id. Hence get associated asset_id from content tbl.
                string sql = selectStatement + " WHERE " + TimestampFilterClause.Generate("t") + " and t.id in (select asset_id from content_tracking c2 where " + ContentSyncFilter.GetInstance().Generate("c2", template.GetIdAndLangClause())+" )";
                // The timestamp filter comes first and the asset test is joined to it with "and",
                // so order does not change the result.
                return sql;
            }
            else
            {
                // This uses the same subquery shape as the tracking branch, reading the live
                // content table.
                return selectStatement + " WHERE " + TimestampFilterClause.Generate("t") + " and t.id in (select asset_id from content c2 where " + ContentSyncFilter.GetInstance().Generate("c2", template.GetIdAndLangClause())+" )";
            }
        }
    }
}
