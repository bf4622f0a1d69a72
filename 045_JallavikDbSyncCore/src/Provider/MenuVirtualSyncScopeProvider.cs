/*
 * Builds a menu-filtered sync query for each scope table. The constructor reads the "menuids"
 * scope filter, keeps its distinct values and creates the query builder from the base class's
 * database and site versions. GenerateSQLQueryForTable quotes each stored id, joins them with
 * commas and hands the list, the lowercased table name and the script's query to the builder.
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
    internal class MenuVirtualSyncScopeProvider : BaseVirtualSyncScopeProvider
    {
        MenuSyncQueryBuilder _queryBuilder;
        /// <summary>
        /// Stays empty when "menuids" is missing or null, which makes every table's query an empty
        /// string.
        /// </summary>
        List<string> _menuIds = new List<string>();

        /// <summary>
        /// Init of MenuVirtualSyncScopeProvider
        /// </summary>
        public MenuVirtualSyncScopeProvider(SyncSessionData syncSessionData, ConfigurationData syncConfigData, string[] scopeTables, ScopeTableCollection scopeDescription, string dbVersion, CmsVersion? siteVersion)
            :
            base(syncSessionData, syncConfigData, scopeTables, scopeDescription, dbVersion, siteVersion)
        {
            List<string> menuIds = null;
            // A missing key leaves menuIds null; a null list under the key is also skipped.
            if (syncSessionData.OptionalScopeFilters.TryGetValue("menuids", out menuIds))
            {
                if ((menuIds != null))
                    _menuIds.AddRange(menuIds.Distinct().ToList());
            }

            _queryBuilder = new MenuSyncQueryBuilder(_databaseVersion, _siteVersion);
        }


        /// <summary>
        /// Returns modified/tuned Sql Query as string.
        /// </summary>
        protected override string GenerateSQLQueryForTable(ScopeTable ti, FilterScript script)
        {
            var strGroupsSyncQuery = string.Empty;

            if (_menuIds != null && _menuIds.Count > 0)
            {
                var stringBuilder = new StringBuilder();
                for (int i = 0; i < _menuIds.Count; i++)
                {
                    // Nulls become empty literals and single quotes are doubled, so ids 5 and o'k
                    // give '5','o''k'.
                    string menuId = (_menuIds[i] ?? string.Empty).Replace("'", "''");
                    if (i == 0)
                    {
                        stringBuilder.Append("'" + menuId + "'");
                    }
                    else
                    {
                        stringBuilder.Append(",'" + menuId + "'");
                    }
                }
                string strMenuIds = stringBuilder.ToString();

                //tunning the main Sql query for menus.
                strGroupsSyncQuery = _queryBuilder.GenerateMenuSyncQuery(ti.Name.ToLower(), script.ActualQuery, strMenuIds);
            }
            // string.Empty when no menu ids are stored; otherwise the builder's result.
            return strGroupsSyncQuery;
        }

    }
}
