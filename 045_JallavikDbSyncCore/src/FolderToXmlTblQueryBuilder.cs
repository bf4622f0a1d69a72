/*
 * Appends where text to a caller-supplied select over folder-to-XML rows, selecting them by folder
 * list or by content filter, and always ANDs the TimestampFilterClause condition on t. The folder
 * query is a single text. The content query chooses tracking or base tables with the site version
 * check from the base class.
 */
using Jallavik.FileSync.Common;
using Jallavik.DbSync.Core;

namespace Jallavik.DbSync.Core
{
    [System.SerializableAttribute()]
    [Jallavik.DbSync.Core.QueryBuilderClassAttribute()]
    [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    public class FolderToXmlTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public FolderToXmlTblQueryBuilder(VersionDetail siteVersion)
            : base(siteVersion)
        {

        }

        /// <summary>
        /// The format arguments are swapped relative to their place in the text: {1} is the
        /// timestamp condition and {0} the folder list. For example, "2,5" gives "WHERE
        /// &lt;condition&gt; and t.folder_id IN (2,5)". An empty list would leave "IN ()".
        /// </summary>
        [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            return selectStatement + string.Format(@" WHERE {1} and t.folder_id IN ({0})", folderIdFilter, TimestampFilterClause.Generate("t"));
        }

        /// <summary>
        /// A row passes when its folder exists and holds at least one content item that matches the
        /// condition generated from template for alias con.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.DbSyncContentLanguages, this.Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from content_folder_tbl_tracking cf 
                                                        where cf.folder_id = t.folder_id and exists
                                                            (select 'x' from content_tracking con where con.folder_id = cf.folder_id and
                                                                " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                            )
                                                    )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // This text compares with alias c, which the caller's select must define alongside t.
            return selectStatement + @" where exists (select 'x' from content_folder_tbl cf 
                                                        where cf.folder_id = c.folder_id and exists
                                                            (select 'x' from content con where con.folder_id = cf.folder_id and
                                                                " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                            )
                                                    )
                                        and " + TimestampFilterClause.Generate("t");
        }
    }
}
