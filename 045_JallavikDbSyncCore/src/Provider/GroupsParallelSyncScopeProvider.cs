/*
 * Produces the incremental-change query for a scope filtered by group ids. The constructor keeps
 * the distinct values of the "groupids" optional filter that parse as a long.
 * GenerateSQLQueryForTable joins them unquoted with commas for GroupsSyncQueryBuilder, together
 * with the lowercased table name and the filter script's query. With no valid ids it returns an
 * empty string, which the base class turns into an exception.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using Jallavik.DbSync.Core.Script;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core.Provider
{
    internal class GroupsParallelSyncScopeProvider : BaseParallelSyncProvider
    {
        #region members

        private GroupsSyncQueryBuilder _queryBuilder;

        /// <summary>
        /// Specific individual Group Ids
        /// </summary>
        private List<string> _groupIds = new List<string>();

        #endregion members

        internal GroupsParallelSyncScopeProvider(SyncSessionData syncSessionData,
                                                 ConfigurationData syncConfigData,
                                                 string[] scopeTables,
                                                 ScopeTableCollection scopeDescription,
                                                 String dbVersion,
                                                 CmsVersion? siteVersion)
            : base(syncSessionData, syncConfigData, scopeTables, scopeDescription, dbVersion, siteVersion)
        {
            List<string> filters = null;
            if (syncSessionData.OptionalScopeFilters.TryGetValue("groupids", out filters) && filters != null)
            {
                // Distinct runs before the parse check on the raw strings, so "7" and "07" both
                // survive. For example, ["12","x","12","7"] becomes 12 and 7. A value such as "-3"
                // also passes, because long.TryParse accepts a leading sign.
                _groupIds.AddRange(filters.Distinct().Where(id => { long number; return long.TryParse(id, out number); }).ToList());
            }

            this._queryBuilder = new GroupsSyncQueryBuilder(_databaseVersion, this._siteVersion);
        }

        protected override String GenerateSQLQueryForTable(ScopeTable ti, FilterScript script)
        {
            string query = String.Empty;
            if (_groupIds != null && _groupIds.Count() > 0)
            {
                var sb = new StringBuilder();
                for (int i = 0; i < _groupIds.Count(); i++)
                {
                    // Ids are appended as they stand, without quotes, which relies on the numeric
                    // check in the constructor. For 12 and 7 this gives 12,7.
                    if (0 == i)
                    {
                        sb.Append(_groupIds[i]);
                    }
                    else
                    {
                        sb.Append("," + _groupIds[i]);
                    }
                }

                string groupIdsString = sb.ToString();

                // The table name is lowercased before it reaches the builder.
                query = this._queryBuilder.GenerateGroupsSyncQuery(ti.Name.ToLower(), script.ActualQuery, groupIdsString);
            }

            return query;
        }
    }
}
