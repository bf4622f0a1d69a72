/*
 * Builds a taxonomy-filtered sync query for each scope table from numeric taxonomy ids. The
 * constructor reads the "taxonomyids" filter, keeping distinct values that parse as long, and the
 * "taxonomylanguages" filter as given, then creates the query builder from the base class's
 * versions. GenerateSQLQueryForTable joins the ids into an unquoted comma list and passes it with
 * the lowercased table name and the script's query to the builder.
 */
namespace Jallavik.DbSync.Core.Provider
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;
    using Script;
    using FileSync.Common;

    [Serializable]
    internal class TaxonomyVirtualSyncScopeProvider : BaseVirtualSyncScopeProvider
    {
        TaxonomySyncQueryBuilder _queryBuilder;
        /// <summary>
        /// Contains only ids that passed long.TryParse, which is what allows them to go into SQL
        /// unquoted.
        /// </summary>
        List<string> _taxonomyIds = new List<string>();
        /// <summary>
        /// Filled from "taxonomylanguages" without Distinct or any format check.
        /// </summary>
        List<string> _taxonomyLanguages = new List<string>();

        #region C# Scope Provider Methods
        /// <summary>
        /// Init of TaxonomyVirtualSyncScopeProvider
        /// </summary>
        internal TaxonomyVirtualSyncScopeProvider(SyncSessionData syncSessionData, ConfigurationData syncConfigData, string[] scopeTables, ScopeTableCollection scopeDescription, string dbVersion, CmsVersion? siteVersion)
            :
            base(syncSessionData, syncConfigData, scopeTables, scopeDescription, dbVersion, siteVersion)
        {
            // One variable serves both lookups; the second TryGetValue overwrites whatever the
            // first one left.
            List<string> taxonomyOptions;
            if (syncSessionData.OptionalScopeFilters.TryGetValue("taxonomyids", out taxonomyOptions))
            {
                // Distinct runs before the parse check, so 3, abc, 3, 9 leaves 3 and 9; null
                // entries fail TryParse and are dropped.
                if ((taxonomyOptions != null))
                    _taxonomyIds.AddRange(taxonomyOptions.Distinct().Where(id => { long value; return long.TryParse(id, out value); }).ToList());
            }

            if (syncSessionData.OptionalScopeFilters.TryGetValue("taxonomylanguages", out taxonomyOptions))
            {
                // Values are kept as given, duplicates included.
                if ((taxonomyOptions != null))
                    _taxonomyLanguages.AddRange(taxonomyOptions.ToList());
            }
            _queryBuilder = new TaxonomySyncQueryBuilder(_databaseVersion, _siteVersion);
        }

        /// <summary>
        /// Returns modified/tuned Sql Query as string.
        /// </summary>
        protected override string GenerateSQLQueryForTable(ScopeTable ti, FilterScript script)
        {
            var strTaxonomySyncQuery = string.Empty;

            if (_taxonomyIds != null && _taxonomyIds.Count > 0)
            {
                var stringBuilder = new StringBuilder();
                // Ids are joined without quoting, so 3 and 9 become 3,9.
                for (int i = 0; i < _taxonomyIds.Count; i++)
                {
                    if (i == 0)
                    {
                        stringBuilder.Append(_taxonomyIds[i]);
                    }
                    else
                    {
                        stringBuilder.Append("," + _taxonomyIds[i]);
                    }
                }

                //tunning the main Sql query.
                strTaxonomySyncQuery = _queryBuilder.GenerateTaxonomySyncQuery(ti.Name.ToLower(), script.ActualQuery, stringBuilder.ToString());
            }
            // string.Empty when no valid taxonomy ids exist, whatever languages were supplied.
            return strTaxonomySyncQuery;
        }

        #endregion
    }
}
