namespace Jallavik.DbSync.Core
{
    using System;

    using global::Jallavik.FileSync.Common;

    /// <summary>
    /// Query builder used for syncing xmlindex_tbl.
    /// </summary>
    [Serializable]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    [QueryBuilderClass]
    public class XmlIndexQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="XmlIndexQueryBuilder"/> class.
        /// </summary>
        /// <param name="siteVersion">The site version.</param>
        public XmlIndexQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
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
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // Sites that support tracking read from the change-tracking tables, and older sites
            // join the live content and folder tables. Both branches keep the same shape, so only
            // the table names differ.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                // The base select must alias the synced table as "t", because the joins and the
                // timestamp filter refer to t.content_id, t.content_language and the "t" prefix. A
                // content row matches only when both id and language agree, so every language
                // version is handled separately.
                return selectStatement
                       + @" inner join content_tracking con on con.content_id = t.content_id and 
                                                                  con.content_language = t.content_language
                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                            cf.folder_id in ("
                       + folderIdFilter
                       + @")
                                        where "
                       + TimestampFilterClause.Generate("t");
            }
            else
            {
                // This is the same join chain as the tracking branch, run against the live tables.
                // Here folderIdFilter is inserted verbatim inside IN (...), so it must already be
                // a comma-separated list of folder ids.
                return selectStatement
                       + @" inner join content con on con.content_id = t.content_id and 
                                                                  con.content_language = t.content_language
                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                            cf.folder_id in ("
                       + folderIdFilter
                       + @")
                                        where "
                       + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Generates a query for content sync
        /// </summary>
        /// <param name="selectStatement">The select statement for the base query</param>
        /// <param name="template">The content sync filter template</param>
        /// <returns>The select statement.</returns>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // This is the same for every site version: the content id/language clause and the
            // timestamp filter are both applied to alias "t" and joined with "and".
            return selectStatement + " where " + ContentSyncFilter.GetInstance().Generate("t", template.GetIdAndLangClause())
                   + @" and "
                   + TimestampFilterClause.Generate("t");
        }
    }
}
