/*
 * Produces the incremental-change query for a scope filtered by taxonomy ids. The constructor
 * keeps the distinct "taxonomyids" values that parse as a long, and reads "taxonomylanguages" as
 * given. GenerateSQLQueryForTable joins the ids unquoted with commas for TaxonomySyncQueryBuilder,
 * together with the lowercased table name and the filter script's query. An empty id list yields
 * an empty string, which the base class turns into an exception.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using Jallavik.DbSync.Core.Script;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core.Provider
{
    internal class TaxonomyParallelSyncScopeProvider : BaseParallelSyncProvider
    {
        #region members

        private TaxonomySyncQueryBuilder _queryBuilder;

        /// <summary>
        /// For Taxonomy Ids and Languages
        /// </summary>
        private List<string> _taxonomyIds = new List<string>();
        private List<string> _taxonomyLanguages = new List<string>();

        #endregion members

        internal TaxonomyParallelSyncScopeProvider(SyncSessionData syncSessionData,
                                                   ConfigurationData syncConfigData,
                                                   string[] scopeTables,
                                                   ScopeTableCollection scopeDescription,
                                                   String dbVersion,
                                                   CmsVersion? siteVersion)
            : base(syncSessionData, syncConfigData, scopeTables, scopeDescription, dbVersion, siteVersion)
        {
            List<string> filters = null;
            if (syncSessionData.OptionalScopeFilters.TryGetValue("taxonomyids", out filters) && filters != null)
            {
                // Distinct runs on the raw strings before the parse check. For example,
                // ["5","5","abc","9"] becomes 5 and 9, while "9" and "09" would both be kept.
                _taxonomyIds.AddRange(filters.Distinct().Where(id => { long number; return long.TryParse(id, out number); }).ToList());
            }

            if (syncSessionData.OptionalScopeFilters.TryGetValue("taxonomylanguages", out filters) && filters != null)
            {
                // Languages are copied as given, with no Distinct and no format check.
                _taxonomyLanguages.AddRange(filters.ToList());
            }

            this._queryBuilder = new TaxonomySyncQueryBuilder(_databaseVersion, this._siteVersion);
        }

        /// <summary>
        /// True only when both lists are non-null, non-empty and of equal count. For example, 2 ids
        /// with 2 languages passes, but 2 ids with 0 languages fails.
        /// </summary>
        private bool HaveConsistentTaxonomyData()
        {
            return (_taxonomyIds != null
                    && _taxonomyLanguages != null
                    && _taxonomyIds.Count() > 0
                    && _taxonomyLanguages.Count() > 0
                    && _taxonomyIds.Count() == _taxonomyLanguages.Count());
        }

        protected override String GenerateSQLQueryForTable(ScopeTable ti, FilterScript script)
        {
            string query = String.Empty;
            // This branch tests only the id list.
            if (_taxonomyIds != null && _taxonomyIds.Count() > 0)
            {
                var idConstruct = new StringBuilder();
                for (int i = 0; i < _taxonomyIds.Count(); i++)
                {
                    // Ids go in unquoted, which relies on the numeric filter in the constructor.
                    // For 5 and 9 this gives 5,9.
                    if (0 == i)
                    {
                        idConstruct.Append(_taxonomyIds[i]);
                    }
                    else
                    {
                        idConstruct.Append("," + _taxonomyIds[i]);
                    }
                }

                // The builder receives the joined ids as one string, with the lowercased table
                // name.
                query = this._queryBuilder.GenerateTaxonomySyncQuery(ti.Name.ToLower(), script.ActualQuery, idConstruct.ToString());
            }

            return query;
        }
    }
}
