/*
 * Extends a caller-supplied select over folder-taxonomy rows (alias t) with where text for three
 * kinds of sync: by folder, by content and by taxonomy. The folder query is one fixed text. The
 * content and taxonomy queries choose between tracking tables and base tables using the site
 * version check inherited from the base class. Every result ends by ANDing the
 * TimestampFilterClause condition on t.
 */
using Jallavik.FileSync.Common;
using Jallavik.DbSync.Core;

namespace Jallavik.DbSync.Core
{
    [System.SerializableAttribute()]
    [Jallavik.DbSync.Core.QueryBuilderClassAttribute()]
    [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    public class FolderTaxonomyTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, ITaxonomySyncQueryBuilder
    {
        public FolderTaxonomyTblQueryBuilder(VersionDetail siteVersion)
            : base(siteVersion)
        {
        }

        [CodeOriginAttribute(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // The format placeholders appear out of order: {1} is the TimestampFilterClause text
            // and {0} the folder list, which gives "WHERE <condition> and t.folder_id IN (4,9)"
            // for the list "4,9".
            return selectStatement + string.Format(@"  WHERE {1} and t.folder_id IN ({0})", folderIdFilter, TimestampFilterClause.Generate("t"));
        }

        /// <summary>
        /// Keeps a folder-taxonomy row when its folder exists and holds at least one content item
        /// that satisfies the condition generated from template for alias con. Folders without such
        /// an item contribute nothing.
        /// </summary>
        [ImplementedForAttribute("8.6+_Packages_ForJalvavia")]
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.DbSyncContentLanguages, this.Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from content_folder_tbl_tracking cf 
                                                        where cf.folder_id = t.folder_id and exists
                                                        (select 'x' from content_tracking con 
                                                            where con.folder_id = cf.folder_id and
                                                            " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // This text compares the folder lookup with alias c instead of t, so the caller's
            // select must define c here, while the timestamp condition still uses t.
            return selectStatement + @" where exists (select 'x' from content_folder_tbl cf 
                                                        where cf.folder_id = c.folder_id and exists
                                                        (select 'x' from content con 
                                                            where con.folder_id = cf.folder_id and
                                                            " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Keeps rows whose taxonomy_id appears as taxonomy_child_id under one of the listed parent
        /// ids in the children table. For taxonomyIdFilter "10", a row with taxonomy_id 11 passes
        /// when the pair (10, 11) exists. Id 10 itself passes only if the table pairs 10 with
        /// itself.
        /// </summary>
        public string GenerateTaxonomySyncQuery(string selectStatement, string taxonomyIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.DbSyncContentLanguages, this.Version.SiteVersion))
            {
                // The SQL line comment in this text ends at the line break that the verbatim
                // string keeps. Without that break, the comment would swallow the exists clause.
                return selectStatement + @" where -- Get children of selected taxonomies
                                              exists (select 'x' from taxonomy_children_tbl_tracking tct
                                                        where tct.taxonomy_child_id = t.taxonomy_id
                                                        and tct.taxonomy_id IN (" + taxonomyIdFilter + @")) 
                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement + @" where -- Get children of selected taxonomies
                                              exists (select 'x' from taxonomy_children_tbl tct
                                                        where tct.taxonomy_child_id = t.taxonomy_id
                                                        and tct.taxonomy_id IN (" + taxonomyIdFilter + @")) 
                                        and " + TimestampFilterClause.Generate("t");
        }
    }
}
