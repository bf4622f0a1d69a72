/*
 * Restricts manual URL alias rows on alias c to content in listed folders or to content matching a
 * content filter, together with the shared timestamp clause on alias t, and neither method checks
 * the site version.
 */
using System;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [Serializable]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Pre86RTMIn85RTM)]
    [QueryBuilderClass]
    public class UrlAliasManualTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public UrlAliasManualTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }

        /// <summary>
        /// The derived table t2 lists content id and language pairs from content_tracking in the
        /// given sync folders and is joined on c.contentid and c.contentlanguage; t2 is a separate
        /// alias from the t used by the timestamp clause.
        /// </summary>
        [CodeOrigin(CodeOriginAttribute.OriginVersion.Pre86RTMIn85RTM)]
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            return selectStatement + String.Format(@" join (select content_id,content_language from content_tracking where sync_folder_id IN ({0}))t2 on c.contentid=t2.content_id and c.contentlanguage=t2.content_language
                            where {1} ", folderIdFilter, TimestampFilterClause.Generate("t"));
        }

        /// <summary>
        /// The content filter is pointed at ContentId and ContentLanguage on alias c.
        /// </summary>
        [CodeOrigin(CodeOriginAttribute.OriginVersion.Pre86RTMIn85RTM)]
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            return selectStatement + " where " + TimestampFilterClause.Generate("t") + " and " +
            BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("c", template.GetIdAndLangClause(), "ContentId", "ContentLanguage");
        }
    }
}
