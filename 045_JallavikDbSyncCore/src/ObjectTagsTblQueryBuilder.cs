/*
 * Appends where text to a caller-supplied select over object tag rows, whose objectid is matched
 * to a folder or to a content item depending on objecttype. The folder query keeps rows with
 * objecttype 1 whose objectid is a listed folder. The content query keeps rows with objecttype 0
 * whose objectid is a content item matching the generated content condition. Each method uses the
 * site version check to choose tracking tables with alias t or base tables with alias c, and ANDs
 * the TimestampFilterClause condition on t.
 */
using Jallavik.FileSync.Common;
using Jallavik.DbSync.Core;

namespace Jallavik.DbSync.Core
{
    [System.SerializableAttribute()]
    [Jallavik.DbSync.Core.QueryBuilderClassAttribute()]
    [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    public class ObjectTagsTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public ObjectTagsTblQueryBuilder(VersionDetail siteVersion)
            : base(siteVersion)
        {
        }

        /// <summary>
        /// Because objecttype is tested inside the exists, rows with any other objecttype never
        /// pass. For example, folderIdFilter "6" keeps a row with objecttype 1 and objectid 6 only
        /// if folder 6 is present in the folder table.
        /// </summary>
        [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.DbSyncContentLanguages, this.Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from content_folder_tbl_tracking cf where
                                                        cf.folder_id in (" + folderIdFilter + @")
                                                        and cf.folder_id = t.objectid
                                                        and t.objecttype = 1
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement + @" where exists (select 'x' from content_folder_tbl cf where
                                                        cf.folder_id in (" + folderIdFilter + @")
                                                        and cf.folder_id = c.objectid
                                                        and c.objecttype = 1
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Content is matched on content_id alone, and the tag row's language is not compared. When
        /// an item has several language rows, the tag passes if any of them satisfies the generated
        /// condition.
        /// </summary>
        [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.DbSyncContentLanguages, this.Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from content_tracking con 
                                                        where " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                        and t.objecttype = 0
                                                        and con.content_id = t.objectid
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // This text reads content and tests c.objecttype and c.objectid, so the caller's
            // select must define c as well as t.
            return selectStatement + @" where exists (select 'x' from content con 
                                                        where " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                        and c.objecttype = 0
                                                        and con.content_id = c.objectid
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }
    }
}
