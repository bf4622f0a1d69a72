/*
 * Appends filter SQL for the taxonomy sync table, aliased t with taxonomy_id and
 * taxonomy_language_id, for folder, content and taxonomy sync. The methods follow the same joins
 * as TaxonomyConfigTblQueryBuilder. Folder sync uses the taxonomy's own items and content. Content
 * sync uses its child taxonomies' type-0 items and their content. Taxonomy sync checks whether the
 * taxonomy is a child of a requested one. The site version decides between *_tracking and base
 * tables, and each query closes with the timestamp predicate on t.
 */
#region Using Directives

using System;
using System.Data.SqlClient;
using Microsoft.Synchronization;
using Microsoft.Synchronization.Data;

using Jallavik.FileSync.Common;
using Jallavik.DbSync.Core;

#endregion Using Directives

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// The constructor only passes the site version to the base class. Every branch check reads it
    /// back through Version.SiteVersion.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class TaxonomySyncTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, ITaxonomySyncQueryBuilder
    {
        public TaxonomySyncTblQueryBuilder(VersionDetail siteVersion)
            : base(siteVersion)
        { }

        /// <summary>
        /// Folder sync runs an exists over taxonomy, item and content rows, all in t's language,
        /// and requires the content's folder to be in folderIdFilter. Because language is tied at
        /// every join, content in a listed folder but in another language does not qualify the row.
        /// folderIdFilter is inserted verbatim and must be a valid SQL list.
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
                // Base-table variant of the same join chain.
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
        /// Content sync moves one level down. taxonomy_children rows whose taxonomy_id and language
        /// equal t's lead to child taxonomies, and their type-0 items must point at content passing
        /// the ContentSyncFilter predicate on con. The predicate is attached to the content join
        /// with and, which for an inner join filters just as a where would.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                return selectStatement + 
                      @" where exists (select 'x' from taxonomy_children_tbl_tracking tc 
                                                        inner join taxonomy_tbl_tracking tx on tx.taxonomy_id = tc.taxonomy_child_id and tx.taxonomy_language_id = tc.taxonomy_language_id
                                                        INNER JOIN dbo.taxonomy_item_tbl_tracking ti ON ti.taxonomy_id = tx.taxonomy_id AND ti.taxonomy_language_id = tx.taxonomy_language_id and ti.taxonomy_item_type = 0 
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
                                                        INNER JOIN dbo.taxonomy_item_tbl ti ON ti.taxonomy_id = tx.taxonomy_id AND ti.taxonomy_language_id = tx.taxonomy_language_id and ti.taxonomy_item_type = 0 
                                                        INNER JOIN dbo.content con ON ti.taxonomy_item_id = con.content_id AND ti.taxonomy_language_id = con.content_language
                                                        and " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                        where tc.taxonomy_id = t.taxonomy_id and tc.taxonomy_language_id = t.taxonomy_language_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t"); 
            }
        }

        /// <summary>
        /// Taxonomy sync follows one level. With taxonomyIdFilter 3, 7, a row for taxonomy 12 is
        /// kept when a taxonomy_children row links 3 or 7 to child 12, in any language, and the row
        /// passes the timestamp predicate. The -- text is a SQL line comment that ends at the
        /// string's line break.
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
                // Base-table variant. taxonomyIdFilter is spliced verbatim, so an empty value
                // leaves IN (), which is not valid T-SQL.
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
