namespace Jallavik.DbSync.Core
{
    using System;
    using global::Jallavik.FileSync.Common;

    /// <summary>
    /// Query builder used for syncing content_tbl.
    /// </summary>
    [Serializable]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    [QueryBuilderClass]
    public class ContentQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ContentQueryBuilder"/> class.
        /// </summary>
        /// <param name="siteVersion">The site version.</param>
        public ContentQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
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
            // The folder column differs by version: folder_id on tracking sites, sync_folder_id
            // otherwise.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                // The timestamp filter comes first. folderIdFilter must be a ready comma-separated
                // id list.
                return selectStatement + $@" WHERE {TimestampFilterClause.Generate("t")} and t.folder_id IN ({folderIdFilter}) ";
            }
            else
            {
                // This is the non-tracking variant, matching on sync_folder_id.
                return selectStatement + $@" WHERE {TimestampFilterClause.Generate("t")} and t.sync_folder_id IN ({folderIdFilter}) ";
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
            // content_tbl rows carry their own id and language, so the clause applies to "t" with
            // no join.
            return selectStatement + " WHERE " + ContentSyncFilter.GetInstance().Generate("t", template.GetIdAndLangClause())
                   + @" and "
                   + TimestampFilterClause.Generate("t");
        }
    }
}
