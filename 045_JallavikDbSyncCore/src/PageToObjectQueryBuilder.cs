/*
 * Extends a caller-supplied SELECT so that page-to-object rows are limited either to chosen
 * folders or to chosen content items, in both cases together with the shared timestamp clause on
 * alias t. The folder query joins content_tracking on page id and language. It picks the folder
 * column according to the site-version compatibility check. The content query does not branch at
 * all.
 */
using System;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    public class PageToObjectQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public PageToObjectQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }

        /// <summary>
        /// The folder column is c2.folder_id when IsCompatible returns true and c2.sync_folder_id
        /// otherwise; folderIdFilter is pasted verbatim into IN (...), so "4,9" yields IN (4,9) and
        /// an empty string yields an empty list.
        /// </summary>
        [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                return selectStatement + String.Format(@" join content_tracking c2 on (c2.content_id=t.page_id and c2.content_language=t.page_language and c2.folder_id IN ({0})) 
                            WHERE {1}", folderIdFilter, TimestampFilterClause.Generate("t"));
            }
            else
            {
                return selectStatement + String.Format(@" join content_tracking c2 on (c2.content_id=t.page_id and c2.content_language=t.page_language and c2.sync_folder_id IN ({0})) 
                            WHERE {1}", folderIdFilter, TimestampFilterClause.Generate("t"));
            }
        }

        [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // The content filter is pointed at page_id and page_language on alias t instead of its
            // default columns, and its last argument is passed as null.
            return selectStatement + " where " + TimestampFilterClause.Generate("t") + " and " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("t", template.GetIdAndLangClause(), "page_id", "page_language", null);
        }
    }
}
