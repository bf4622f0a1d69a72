/*
 * Appends where text to a caller-supplied select over form rows. It keeps rows whose form_id
 * belongs to content in the selected folders, or that match the generated content condition, and
 * always ANDs the TimestampFilterClause condition on t.
 */
using Jallavik.FileSync.Common;
using Jallavik.DbSync.Core;

namespace Jallavik.DbSync.Core
{
    [System.SerializableAttribute()]
    [Jallavik.DbSync.Core.QueryBuilderClassAttribute()]
    [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    public class FormTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public FormTblQueryBuilder(VersionDetail siteVersion)
            : base(siteVersion)
        {
        }

        /// <summary>
        /// Folder selection goes through content: form_id is compared with the content_id of items
        /// in the listed folders. Those items come from content_tracking or content depending on
        /// the version check, with t or c as the outer alias.
        /// </summary>
        [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.DbSyncContentLanguages, this.Version.SiteVersion))
            {
                return selectStatement + string.Format(@" WHERE {1} and t.form_id in (select content_id from content_tracking where folder_id IN ({0}))", folderIdFilter, TimestampFilterClause.Generate("t"));
            }

            return selectStatement + string.Format(@" WHERE {1} and c.form_id in (select content_id from content where folder_id IN ({0}))", folderIdFilter, TimestampFilterClause.Generate("t"));
        }

        [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // Unlike the other content queries in these builders, the generator receives "form_id"
            // as its third argument, the last two stay null, and no version branch is taken.
            return selectStatement + " WHERE " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("t", template.GetIdAndLangClause(), "form_id", null, null) + " and " + TimestampFilterClause.Generate("t");
        }
    }
}
