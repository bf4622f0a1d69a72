namespace Jallavik.DbSync.Core
{
    using System;

    using global::Jallavik.FileSync.Common;

    /// <summary>
    /// Query builder used for syncing content_edit_tbl
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    public class ContentEditQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ContentEditQueryBuilder"/> class.
        /// </summary>
        /// <param name="siteVersion">The site version.</param>
        public ContentEditQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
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
            // Tracking sites filter by folder_id, and other sites by sync_folder_id, so the column
            // name depends on the site version.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                // The trailing space lets callers append more SQL without the pieces running
                // together.
                return selectStatement + $@" WHERE {TimestampFilterClause.Generate("t")} and t.folder_id IN ({folderIdFilter}) ";
            }
            else
            {
                // Here folderIdFilter is inserted unchanged inside IN (...).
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
            // Tracking sites apply the id/language clause to "t". The other branch applies it to
            // "c", which the base select must define.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                // The clause and the timestamp filter are joined with "and", so a row must pass
                // both.
                return selectStatement + " WHERE " + ContentSyncFilter.GetInstance().Generate("t", template.GetIdAndLangClause()) + " and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // This filter relies on alias "c" existing in selectStatement.
                return selectStatement + " WHERE " + ContentSyncFilter.GetInstance().Generate("c", template.GetIdAndLangClause()) + " and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
