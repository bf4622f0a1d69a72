/*
 * Builds SQL that keeps rows of the outer table t only when some content row uses the same
 * externalcontenttypeid. The content is limited either to a list of folders or to the rows picked
 * by a content filter. Each method appends a correlated EXISTS subquery plus the timestamp clause
 * for t to the caller's select statement. The site version in the base class chooses between the
 * _tracking tables and the base tables.
 */
namespace Jallavik.DbSync.Core
{
    using System;
    using System.Linq;
    using Jallavik.FileSync.Common;

    /// <summary>
    /// Query builder for Externalcontenttype table.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class ExternalcontenttypeQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ExternalcontenttypeQueryBuilder"/> class.
        /// </summary>
        /// <param name="siteVersion">The site version.</param>
        public ExternalcontenttypeQueryBuilder(VersionDetail siteVersion)
            : base(siteVersion)
        {
        }

        /// <summary>
        /// Contentttype is only carried over when contents with external content types are tracked. 
        /// </summary>
        /// <param name="selectStatement">The select statement.</param>
        /// <param name="folderIdFilter">The folder id filter clause.</param>
        /// <returns>The query.</returns>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // A site version that IsCompatible accepts for v85EWS reads content_tracking and
            // content_folder_tbl_tracking, and any other reads content and content_folder_tbl. The
            // folder list is pasted inside IN ( ) in the join condition, so a content row only
            // counts when its folder is in that list.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.v85EWS, Version.SiteVersion))
            {
                // A content type used by many content rows still yields its row once, since EXISTS
                // stops at the first match. A type used by no content in the listed folders is
                // left out.
                return selectStatement + @" where exists (select 'x' from content_tracking con  
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and 
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        WHERE con.externalcontenttypeid = t.externalcontenttypeid
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Same test against the base tables; the folder condition in the ON clause of the
                // inner join filters just as a WHERE would.
                return selectStatement + @" where exists (select 'x' from content con  
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and 
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        WHERE con.externalcontenttypeid = t.externalcontenttypeid
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Contentttype is only carried over when contents with external content types are tracked. 
        /// </summary>
        /// <param name="selectStatement">The select statement</param>
        /// <param name="template">The template</param>
        /// <returns>The sql query</returns>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // The content condition is generated by BaseSyncFilter<ContentSyncFilter> for alias
            // con from template.GetIdAndLangClause() and ANDed with the type match. The version
            // test picks content_tracking or content as in the folder query.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.v85EWS, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from content_tracking con WHERE con.externalcontenttypeid = t.externalcontenttypeid and 
                                                      " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause()) + @"
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Base-table form: only content rows that meet the generated condition and share
                // t's externalcontenttypeid keep the row.
                return selectStatement + @" where exists (select 'x' from content con WHERE con.externalcontenttypeid = t.externalcontenttypeid and 
                                                      " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause()) + @"
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
