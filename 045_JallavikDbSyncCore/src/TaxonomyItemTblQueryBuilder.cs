/*
 * Limits taxonomy item rows by folder or by content filter, and taxonomy rows by parent taxonomy,
 * each combined with the shared timestamp clause on alias t. The folder and content queries keep
 * only items with taxonomy_item_type 0 and match them to content on id and language. The folder
 * and taxonomy methods branch on the compatibility check; the content method does not.
 */
using System;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    public class TaxonomyItemTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder,
        ITaxonomySyncQueryBuilder
    {
        /// <summary>
        /// Adds no state; siteVersion goes straight to the BaseTableQueryBuilder constructor.
        /// </summary>
        public TaxonomyItemTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }

        /// <summary>
        /// Inner-joins content_tracking on item id and language with the type-0 test inside the ON
        /// clause, so only items tied to content in the listed folders survive; with "4,9" the test
        /// is c2.folder_id IN (4,9) when compatible and c2.sync_folder_id IN (4,9) otherwise.
        /// </summary>
        [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                return selectStatement + String.Format(@" join content_tracking c2 on (c2.content_id=t.taxonomy_item_id and c2.content_language=t.taxonomy_item_language and t.taxonomy_item_type=0 and c2.folder_id IN ({0})) 
                            WHERE  {1}", folderIdFilter, TimestampFilterClause.Generate("t"));
            }
            else
            {
                return selectStatement + String.Format(@" join content_tracking c2 on (c2.content_id=t.taxonomy_item_id and c2.content_language=t.taxonomy_item_language and t.taxonomy_item_type=0 and c2.sync_folder_id IN ({0})) 
                            WHERE  {1}", folderIdFilter, TimestampFilterClause.Generate("t"));
            }
        }

        /// <summary>
        /// The content filter is pointed at taxonomy_item_id and taxonomy_item_language on t, and
        /// the type-0 test is appended last.
        /// </summary>
        [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            return selectStatement + " where "
                + TimestampFilterClause.Generate("t") + " and "
                + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("t", template.GetIdAndLangClause(), "taxonomy_item_id", "taxonomy_item_language")
                + " and  t.taxonomy_item_type=0";
        }

        /// <summary>
        /// Rows pass when taxonomy_children_tbl records their taxonomy_id as a child of a taxonomy
        /// in taxonomyIdFilter. A listed taxonomy passes only if the table also records it as a
        /// child of a listed one. The compatible branch reads taxonomy_children_tbl_tracking.
        /// </summary>
        public string GenerateTaxonomySyncQuery(string selectStatement, string taxonomyIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                return selectStatement + $@" where -- Get children of selected taxonomies
                                              exists (select 'x' from taxonomy_children_tbl_tracking tct
                                                        where tct.taxonomy_child_id = t.taxonomy_id
                                                        and tct.taxonomy_id IN ({taxonomyIdFilter}) 
                                                      ) 
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + $@" where -- Get children of selected taxonomies
                                              exists (select 'x' from taxonomy_children_tbl tct
                                                        where tct.taxonomy_child_id = t.taxonomy_id
                                                        and tct.taxonomy_id IN ({taxonomyIdFilter}) 
                                                      ) 
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
