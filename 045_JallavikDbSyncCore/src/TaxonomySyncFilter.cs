/*
 * Taxonomy flavour of BaseSyncFilter. Its default column names, taxonomy_id and
 * taxonomy_language_id, match TaxonomySyncFilterTemplate, so a clause built there can be renamed
 * here. Generate only forwards to the base.
 */
namespace Jallavik.DbSync.Core
{
    class TaxonomySyncFilter : BaseSyncFilter<TaxonomySyncFilter>
    {
        internal override string Generate(string aliasName, string whereClause, string taxonomyIdColumnName = null, string taxonomyLanguageColumnName = null, string langAliasName = null)
        {
            return base.Generate(aliasName, whereClause, taxonomyIdColumnName, taxonomyLanguageColumnName, langAliasName);
        }

        protected override string Column1Name
        {
            get
            {
                return "taxonomy_id";
            }
        }

        protected override string Column2Name
        {
            get
            {
                return "taxonomy_language_id";
            }
        }
    }
}
