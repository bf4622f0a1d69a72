/*
 * Builds a package-definition-filtered sync query for each scope table. The constructor reads the
 * "packagedefnids" scope filter, keeps its distinct values and creates the query builder from the
 * base class's database and site versions. GenerateSQLQueryForTable quotes and escapes each stored
 * id, joins them with commas and passes that list, with the lowercased table name and the script's
 * query, to the builder.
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
    internal class PackageDefinitionVirtualSyncScopeProvider : BaseVirtualSyncScopeProvider
    {
        PackageDefinitionSyncQueryBuilder _queryBuilder;
        /// <summary>
        /// Empty unless the "packagedefnids" filter holds a non-null list; when empty, every table
        /// gets an empty query string.
        /// </summary>
        List<string> _packageIds = new List<string>();

        #region C# Scope Provider Methods
        /// <summary>
        /// Init of PackageDefinitionVirtualSyncScopeProvider
        /// </summary>
        internal PackageDefinitionVirtualSyncScopeProvider(SyncSessionData syncSessionData, ConfigurationData syncConfigData, string[] scopeTables, ScopeTableCollection scopeDescription, string dbVersion, CmsVersion? siteVersion)
            :
            base(syncSessionData, syncConfigData, scopeTables, scopeDescription, dbVersion, siteVersion)
        {
            List<string> packageIds = null;
            // TryGetValue leaves packageIds null when the key is absent, and a null list stored
            // under the key is skipped too.
            if (syncSessionData.OptionalScopeFilters.TryGetValue("packagedefnids", out packageIds))
            {
                if ((packageIds != null))
                    _packageIds.AddRange(packageIds.Distinct().ToList());
            }

            _queryBuilder = new PackageDefinitionSyncQueryBuilder(_databaseVersion, _siteVersion);
        }


        /// <summary>
        /// Returns modified/tuned Sql Query as string.
        /// </summary>
        protected override string GenerateSQLQueryForTable(ScopeTable ti, FilterScript script)
        {
            var strQuery = string.Empty;

            if (_packageIds != null && _packageIds.Count > 0)
            {
                var stringBuilder = new StringBuilder();
                for (int i = 0; i < _packageIds.Count; i++)
                {
                    // Null ids become empty literals and each single quote is doubled; ids p1 and
                    // a'b yield 'p1','a''b'.
                    string packageId = (_packageIds[i] ?? string.Empty).Replace("'", "''");
                    if (i == 0)
                    {
                        stringBuilder.Append("'" + packageId + "'");
                    }
                    else
                    {
                        stringBuilder.Append(",'" + packageId + "'");
                    }
                }
                string strPackageIds = stringBuilder.ToString();

                //tunning the main Sql query for package definition.
                strQuery = _queryBuilder.GeneratePackageDefinitionSyncQuery(ti.Name.ToLower(), script.ActualQuery, strPackageIds);
            }
            // string.Empty when no ids are stored; otherwise whatever the builder produces.
            return strQuery;
        }

        #endregion
    }
}
