namespace Jallavik.DbSync.Core
{
    using System;
    using global::Jallavik.FileSync.Common;

    /// <summary>
    /// Query builder used for syncing customfield_folder_tbl.
    /// </summary>
    [Serializable]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    [QueryBuilderClass]
    public class CustomFieldFolderTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="CustomFieldFolderTblQueryBuilder"/> class.
        /// </summary>
        /// <param name="siteVersion">The site version.</param>
        public CustomFieldFolderTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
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
            // The format arguments are swapped on purpose: {1} is the timestamp filter and {0} is
            // the folder list.
            return selectStatement
                   + string.Format(@" WHERE {1} and t.folder_id IN ({0})", folderIdFilter, TimestampFilterClause.Generate("t"));
        }

        /// <summary>
        /// Generates a query for content sync
        /// </summary>
        /// <param name="selectStatement">The select statement for the base query</param>
        /// <param name="template">The content sync filter template</param>
        /// <returns>
        /// The select statement.
        /// </returns>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // A custom-field folder row is kept when its folder exists and contains content
            // matching the id/language clause.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                // The two nested exists tests each return the row once, however many matches they
                // find.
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
                // This is the live-table form of the nested folder and content test.
                return selectStatement + @" where exists (select 'x' from content_folder_tbl cf 
                                                        where cf.folder_id = c.folder_id and exists
                                                        (select 'x' from content con 
                                                            where con.folder_id = cf.folder_id and
                                                            " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause())+ @" 
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
