/*
 * Builds the filtered select for edit metadata rows by appending join and where text to a
 * caller-supplied select over alias t. The folder query joins content_tracking on content id and
 * language and matches the folder list against folder_id or sync_folder_id, depending on the site
 * version check. The content query appends the generated content condition, and both end with the
 * TimestampFilterClause condition on t.
 */
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [System.SerializableAttribute()]
    [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    [Jallavik.DbSync.Core.QueryBuilderClassAttribute()]
    public class EditMetaTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public EditMetaTblQueryBuilder(VersionDetail siteVersion)
            : base(siteVersion)
        {
        }

        /// <summary>
        /// The join is an inner join, so a metadata row with no content_tracking row for its id and
        /// language is dropped whatever its folder. {0} is the folder list, which must be non-empty
        /// because it sits inside IN (...), and {1} is the timestamp condition.
        /// </summary>
        [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.DbSyncContentLanguages, this.Version.SiteVersion))
            {
                return selectStatement + string.Format(@" join content_tracking c2 on (c2.content_id=t.content_id and c2.content_language=t.content_language and c2.folder_id IN ({0})) 
                            WHERE {1}", folderIdFilter, TimestampFilterClause.Generate("t"));
            }

            // Sites that fail the check match the list against content_tracking's sync_folder_id
            // instead of folder_id; the rest of the text is the same.
            return selectStatement + string.Format(@" join content_tracking c2 on (c2.content_id=t.content_id and c2.content_language=t.content_language and c2.sync_folder_id IN ({0})) 
                            WHERE {1}", folderIdFilter, TimestampFilterClause.Generate("t"));
        }

        [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // This method has no version branch. The generated condition is applied to alias t
            // itself rather than to a joined content table.
            return selectStatement + " WHERE " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("t", template.GetIdAndLangClause(), null, null, null) + " and " + TimestampFilterClause.Generate("t");
        }
    }

}
