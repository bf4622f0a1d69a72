/*
 * Restricts site-map rows either to listed folders or to folders that hold content matching a
 * content filter, each combined with the shared timestamp clause on alias t. Both methods branch
 * on the compatibility check. The true side reads folderid on alias t and the *_tracking tables.
 * The other side reads folderid on alias c and the base tables.
 */
using System;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [Serializable]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    [QueryBuilderClass]
    public class SiteMapQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// Adds no state; siteVersion goes straight to the BaseTableQueryBuilder constructor.
        /// </summary>
        public SiteMapQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }

        /// <summary>
        /// The folder column here is folderid rather than folder_id; with "2,6" the compatible
        /// branch yields " WHERE &lt;timestamp on t&gt; and t.folderid IN (2,6)".
        /// </summary>
        [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                return selectStatement + String.Format(@" WHERE {1} and t.folderid IN ({0})",
                    folderIdFilter, TimestampFilterClause.Generate("t"));
            }
            else
            {
                return selectStatement + String.Format(@" WHERE {1} and c.folderid IN ({0})",
                    folderIdFilter, TimestampFilterClause.Generate("t"));
            }
        }

        /// <summary>
        /// A row passes when its folderid names a folder row that contains at least one content
        /// item matching the filter; nested EXISTS tests never multiply rows, so a folder with many
        /// matching items still yields each site-map row once.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                // True branch: content_folder_tbl_tracking and content_tracking, correlated on
                // t.folderid; the content filter is applied to alias con.
                return selectStatement + $@" where exists (select 'x' from content_folder_tbl_tracking cf 
                                                        where cf.folder_id = t.folderid and exists
                                                        (select 'x' from content_tracking con 
                                                            where con.folder_id = cf.folder_id and
                                                            " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");

            }
            else
            {
                // Other branch: the same nested test over content_folder_tbl and content,
                // correlated on c.folderid.
                return selectStatement + $@" where exists (select 'x' from content_folder_tbl cf 
                                                        where cf.folder_id = c.folderid and exists
                                                        (select 'x' from content con 
                                                            where con.folder_id = cf.folder_id and
                                                            " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
