/*
 * Produces the incremental-change query for a scope filtered by menu ids. The constructor reads
 * the distinct values of the "menuids" optional filter. GenerateSQLQueryForTable quotes each id
 * and joins them with commas, then passes the list to MenuSyncQueryBuilder with the lowercased
 * table name and the filter script's query. An empty id list yields an empty string, which the
 * base class turns into an exception.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using Jallavik.DbSync.Core.Script;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core.Provider
{
    internal class MenuParallelSyncScopeProvider : BaseParallelSyncProvider
    {
        #region members

        private MenuSyncQueryBuilder _queryBuilder;

        /// <summary>
        /// For Menu Ids
        /// </summary>
        private List<string> _menuIds = new List<string>();

        #endregion members

        public MenuParallelSyncScopeProvider(SyncSessionData syncSessionData,
                                             ConfigurationData syncConfigData,
                                             string[] scopeTables,
                                             ScopeTableCollection scopeDescription,
                                             String dbVersion,
                                             CmsVersion? siteVersion)
            : base(syncSessionData, syncConfigData, scopeTables, scopeDescription, dbVersion, siteVersion)
        {
            List<string> filters = null;
            // A missing key or a null list leaves _menuIds empty.
            if (syncSessionData.OptionalScopeFilters.TryGetValue("menuids", out filters) && filters != null)
            {
                // Only exact duplicate strings are removed.
                _menuIds.AddRange(filters.Distinct().ToList());
            }
            _queryBuilder = new MenuSyncQueryBuilder(_databaseVersion, _siteVersion);
        }

        protected override String GenerateSQLQueryForTable(ScopeTable ti, FilterScript script)
        {
            string query = String.Empty;

            if (_menuIds != null && _menuIds.Count() > 0)
            {
                var sb = new StringBuilder();
                for (int i = 0; i < _menuIds.Count(); i++)
                {
                    // Null ids become empty strings, and each single quote is doubled. For
                    // example, ids 3 and x'y become '3','x''y'.
                    string id = (_menuIds[i] ?? String.Empty).Replace("'", "''");
                    if (0 == i)
                    {
                        sb.Append("'" + id + "'");
                    }
                    else
                    {
                        sb.Append(",'" + id + "'");
                    }
                }

                string menuIdsString = sb.ToString();

                // The builder receives the whole quoted list as one string.
                query = this._queryBuilder.GenerateMenuSyncQuery(ti.Name.ToLower(), script.ActualQuery, menuIdsString);
            }

            return query;
        }
    }
}
