/*
 * Produces the incremental-change query for a scope filtered by package definition ids. The
 * constructor reads the distinct values of the "packagedefnids" optional filter.
 * GenerateSQLQueryForTable quotes each id, joins them with commas and hands the list to
 * PackageDefinitionSyncQueryBuilder, together with the lowercased table name and the filter
 * script's query. With no ids the result is empty, and the base class then throws.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using Jallavik.DbSync.Core.Script;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core.Provider
{
    internal class PackageDefinitionParallelSyncScopeProvider : BaseParallelSyncProvider
    {
        #region members

        private PackageDefinitionSyncQueryBuilder _queryBuilder;

        /// <summary>
        /// For Package Ids
        /// </summary>
        private List<string> _packageIds = new List<string>();

        #endregion members

        public PackageDefinitionParallelSyncScopeProvider(SyncSessionData syncSessionData,
                                                          ConfigurationData syncConfigData,
                                                          string[] scopeTables,
                                                          ScopeTableCollection scopeDescription,
                                                          String dbVersion,
                                                          CmsVersion? siteVersion)
            : base(syncSessionData, syncConfigData, scopeTables, scopeDescription, dbVersion, siteVersion)
        {
            List<string> filters = null;
            // The filter key is "packagedefnids"; with no such key, or a null list, _packageIds
            // stays empty.
            if (syncSessionData.OptionalScopeFilters.TryGetValue("packagedefnids", out filters) && filters != null)
            {
                // Distinct keeps the first occurrence of each exact string and drops later
                // repeats.
                _packageIds.AddRange(filters.Distinct().ToList());
            }
            _queryBuilder = new PackageDefinitionSyncQueryBuilder(_databaseVersion, _siteVersion);
        }

        protected override String GenerateSQLQueryForTable(ScopeTable ti, FilterScript script)
        {
            string query = String.Empty;

            if (_packageIds != null && _packageIds.Count() > 0)
            {
                var sb = new StringBuilder();
                for (int i = 0; i < _packageIds.Count(); i++)
                {
                    // A null id becomes an empty quoted value, and single quotes are doubled. For
                    // example, p1 and p'2 become 'p1','p''2'.
                    string id = (_packageIds[i] ?? String.Empty).Replace("'", "''");
                    if (0 == i)
                    {
                        sb.Append("'" + id + "'");
                    }
                    else
                    {
                        sb.Append(",'" + id + "'");
                    }
                }

                string pDefIdsString = sb.ToString();

                // The table name is lowercased before it is passed, together with the quoted id
                // list.
                query = this._queryBuilder.GeneratePackageDefinitionSyncQuery(ti.Name.ToLower(), script.ActualQuery, pDefIdsString);
            }

            return query;
        }
    }
}
