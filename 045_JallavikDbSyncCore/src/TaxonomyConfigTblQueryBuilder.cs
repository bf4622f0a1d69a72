/*
 * Appends filter SQL for the taxonomy configuration table, aliased t and matched on taxonomy_id
 * and taxonomy_language_id. Folder sync keeps a row when the taxonomy's own items lead to content
 * in a listed folder. Content sync looks at the taxonomy's child taxonomies and their items
 * instead. Taxonomy sync keeps rows for taxonomies that are direct children of requested ones.
 * Each method reads tracking or base tables depending on the site version and ends with the
 * timestamp predicate on t.
 */
#region Using Directives

using System;
using System.Data.SqlClient;
using Microsoft.Synchronization;
using Microsoft.Synchronization.Data;

using Jallavik.FileSync.Common;
using Jallavik.DbSync.Core;
using Jallavik.Cms.Contracts;

#endregion Using Directives

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// The generated SQL is the same as TaxonomySyncTblQueryBuilder's apart from whitespace, so
    /// both tables are filtered the same way in every sync mode.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class TaxonomyConfigTblQueryBuilder : BaseTableQueryBuilder,
                                     IFolderSyncQueryBuilder, IContentSyncQueryBuilder, ITaxonomySyncQueryBuilder
    {
        public TaxonomyConfigTblQueryBuilder(VersionDetail siteVersion)
            : base(siteVersion)
        { }

        /// <summary>
        /// Folder sync links the taxonomy of row t, in t's language, through taxonomy items to
        /// content in the same language. The row is kept when any such content lies in a folder
        /// from folderIdFilter. The filter is spliced verbatim, so an empty value leaves in ().
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                return selectStatement + 
                      @" where exists (select 'x' from taxonomy_tbl_tracking tx 
                                                        INNER JOIN dbo.taxonomy_item_tbl_tracking ti ON ti.taxonomy_id = tx.taxonomy_id AND 
                                                                                               ti.taxonomy_language_id = tx.taxonomy_language_id 
                                                        INNER JOIN dbo.content_tracking con ON ti.taxonomy_item_id = con.content_id AND 
                                                                                      ti.taxonomy_language_id = con.content_language
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter +
                                                @")
                                                        where tx.taxonomy_id = t.taxonomy_id and 
                                                              t.taxonomy_language_id = tx.taxonomy_language_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Base-table variant of the folder test.
                return selectStatement + 
                      @" where exists (select 'x' from taxonomy_tbl tx 
                                                        INNER JOIN dbo.taxonomy_item_tbl ti ON ti.taxonomy_id = tx.taxonomy_id AND 
                                                                                               ti.taxonomy_language_id = tx.taxonomy_language_id 
                                                        INNER JOIN dbo.content con ON ti.taxonomy_item_id = con.content_id AND 
                                                                                      ti.taxonomy_language_id = con.content_language
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter +
                                                @")
                                                        where tx.taxonomy_id = t.taxonomy_id and 
                                                              t.taxonomy_language_id = tx.taxonomy_language_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t"); 
            }
        }

        /// <summary>
        /// Content sync ignores t's own items. It goes from t through taxonomy_children to the
        /// child taxonomies, then to their type-0 items and their content, which must pass the
        /// ContentSyncFilter predicate for alias con. A taxonomy whose own items match but whose
        /// children's items do not is therefore not kept.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                return selectStatement + 
                      @" where exists (select 'x' from taxonomy_children_tbl_tracking tc 
                                                        inner join taxonomy_tbl_tracking tx on tx.taxonomy_id = tc.taxonomy_child_id and tx.taxonomy_language_id = tc.taxonomy_language_id
                                                        INNER JOIN dbo.taxonomy_item_tbl_tracking ti ON ti.taxonomy_id = tx.taxonomy_id AND ti.taxonomy_language_id = tx.taxonomy_language_id and ti.taxonomy_item_type= 0 
                                                        INNER JOIN dbo.content_tracking con ON ti.taxonomy_item_id = con.content_id AND ti.taxonomy_language_id = con.content_language
                                                        and " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                        where tc.taxonomy_id = t.taxonomy_id and tc.taxonomy_language_id = t.taxonomy_language_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Base-table variant of the content test.
                return selectStatement + 
                      @" where exists (select 'x' from taxonomy_children_tbl tc 
                                                        inner join taxonomy_tbl tx on tx.taxonomy_id = tc.taxonomy_child_id and tx.taxonomy_language_id = tc.taxonomy_language_id
                                                        INNER JOIN dbo.taxonomy_item_tbl ti ON ti.taxonomy_id = tx.taxonomy_id AND ti.taxonomy_language_id = tx.taxonomy_language_id and ti.taxonomy_item_type= 0 
                                                        INNER JOIN dbo.content con ON ti.taxonomy_item_id = con.content_id AND ti.taxonomy_language_id = con.content_language
                                                        and " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                        where tc.taxonomy_id = t.taxonomy_id and tc.taxonomy_language_id = t.taxonomy_language_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t"); 
            }
        }

        /// <summary>
        /// Taxonomy sync keeps t when it is listed as a direct child of a taxonomy in
        /// taxonomyIdFilter. With a filter of 5, a row for taxonomy 9 is kept only if a
        /// taxonomy_children row has taxonomy_id 5 and taxonomy_child_id 9, and the row also passes
        /// the timestamp predicate. The -- comment ends at the verbatim string's line break, so the
        /// exists on the next line still runs.
        /// </summary>
        public string GenerateTaxonomySyncQuery(string selectStatement, string taxonomyIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                return selectStatement +
                        @" where -- Get children of selected taxonomies
                                              exists (select 'x' from taxonomy_children_tbl_tracking tct
                                                          where tct.taxonomy_child_id = t.taxonomy_id
                                                          and tct.taxonomy_id IN (" + taxonomyIdFilter +
                                                    @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Base-table variant. Neither branch compares the language column, so a child link
                // in any language qualifies the row.
                return selectStatement +
                        @" where -- Get children of selected taxonomies
                                              exists (select 'x' from taxonomy_children_tbl tct
                                                          where tct.taxonomy_child_id = t.taxonomy_id
                                                          and tct.taxonomy_id IN (" + taxonomyIdFilter +
                                                    @") 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

    }
}
