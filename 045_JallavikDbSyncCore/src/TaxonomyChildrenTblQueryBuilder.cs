/*
 * Appends filter SQL for the taxonomy-children link table, aliased t, where each row ties a
 * taxonomy to a child taxonomy in one language. Folder and content sync test the child side. The
 * taxonomy named by t.taxonomy_child_id, in t's language, must have a taxonomy item that points at
 * content meeting the folder or content condition. Taxonomy sync instead keeps rows whose
 * taxonomy_id is itself a child of one of the requested taxonomies. Every method chooses tracking
 * or base tables from the site version.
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
    /// The taxonomy joins always pair id with language, so a child taxonomy counts only through
    /// items and content in the same language as the link row.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class TaxonomyChildrenTblQueryBuilder : BaseTableQueryBuilder, 
                                                   IFolderSyncQueryBuilder, IContentSyncQueryBuilder, ITaxonomySyncQueryBuilder
    {
        public TaxonomyChildrenTblQueryBuilder(VersionDetail siteVersion)
            : base(siteVersion)
        { }

        /// <summary>
        /// Folder sync follows the child taxonomy through taxonomy_item to content (item id to
        /// content_id, language to content_language). It keeps the row when one of those content
        /// rows sits in a folder from folderIdFilter, which is spliced verbatim. Items of every
        /// type count here, unlike content sync.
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
                                                        where tx.taxonomy_id = t.taxonomy_child_id and 
                                                              t.taxonomy_language_id = tx.taxonomy_language_id)
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Base-table form of the same test.
                return selectStatement + 
                      @" where exists (select 'x' from taxonomy_tbl tx 
                                                        INNER JOIN dbo.taxonomy_item_tbl ti ON ti.taxonomy_id = tx.taxonomy_id AND 
                                                                                               ti.taxonomy_language_id = tx.taxonomy_language_id 
                                                        INNER JOIN dbo.content con ON ti.taxonomy_item_id = con.content_id AND 
                                                                                      ti.taxonomy_language_id = con.content_language
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter +
                                                @")
                                                        where tx.taxonomy_id = t.taxonomy_child_id and 
                                                              t.taxonomy_language_id = tx.taxonomy_language_id)
                                        and " + TimestampFilterClause.Generate("t"); 
            }
        }

        /// <summary>
        /// Content sync restricts items to taxonomy_item_type = 0. It places the ContentSyncFilter
        /// predicate for con in the join condition rather than in a where; with inner joins the
        /// effect is the same as filtering.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                return selectStatement + 
                      @" where exists (select 'x' from taxonomy_tbl_tracking tx 
                                                        INNER JOIN dbo.taxonomy_item_tbl_tracking ti ON ti.taxonomy_id = tx.taxonomy_id AND ti.taxonomy_language_id = tx.taxonomy_language_id and ti.taxonomy_item_type = 0
                                                        INNER JOIN dbo.content_tracking con ON ti.taxonomy_item_id = con.content_id AND ti.taxonomy_language_id = con.content_language
                                                        and " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                        where tx.taxonomy_id = t.taxonomy_child_id and t.taxonomy_language_id = tx.taxonomy_language_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Base-table form of the content test.
                return selectStatement + 
                      @" where exists (select 'x' from taxonomy_tbl tx 
                                                        INNER JOIN dbo.taxonomy_item_tbl ti ON ti.taxonomy_id = tx.taxonomy_id AND ti.taxonomy_language_id = tx.taxonomy_language_id and ti.taxonomy_item_type = 0
                                                        INNER JOIN dbo.content con ON ti.taxonomy_item_id = con.content_id AND ti.taxonomy_language_id = con.content_language
                                                        and " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                        where tx.taxonomy_id = t.taxonomy_child_id and t.taxonomy_language_id = tx.taxonomy_language_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t"); 
            }
        }

        /// <summary>
        /// Taxonomy sync compares t.taxonomy_id, not t.taxonomy_child_id, against the children of
        /// the taxonomies in taxonomyIdFilter, and follows one level only. The timestamp predicate
        /// on t is appended inside the in (select ...) subquery, before its closing parenthesis,
        /// where it still refers to the outer row.
        /// </summary>
        public string GenerateTaxonomySyncQuery(string selectStatement, string taxonomyIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                return selectStatement + @" where t.taxonomy_id IN (select tct.taxonomy_child_id from taxonomy_children_tbl_tracking tct
                                            where tct.taxonomy_id IN (" + taxonomyIdFilter + @") and " + TimestampFilterClause.Generate("t") + ")";
            }
            else
            {
                // Base-table form, with the timestamp predicate placed the same way.
                return selectStatement + @" where t.taxonomy_id IN (select tct.taxonomy_child_id from taxonomy_children_tbl tct
                                            where tct.taxonomy_id IN (" + taxonomyIdFilter + @") and " + TimestampFilterClause.Generate("t") + ")";
            }
        }
    }
}
