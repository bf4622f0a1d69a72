/*
 * Builds a group-filtered sync query for each scope table from numeric group ids. The constructor
 * takes the "groupids" scope filter, keeps the distinct values that parse as long and creates the
 * query builder from the base class's versions. GenerateSQLQueryForTable joins those ids into an
 * unquoted comma list and passes it, with the lowercased table name and the script's query, to the
 * builder.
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
    internal class GroupsVirtualSyncScopeProvider : BaseVirtualSyncScopeProvider
    {
        GroupsSyncQueryBuilder _queryBuilder;
        /// <summary>
        /// Holds only ids that passed long.TryParse, which is what lets them be written into SQL
        /// without quotes.
        /// </summary>
        List<string> _groupIds = new List<string>();

        #region C# Scope Provider Methods
        /// <summary>
        /// Init of GroupsVirtualSyncScopeProvider
        /// </summary>
        internal GroupsVirtualSyncScopeProvider(SyncSessionData syncSessionData, ConfigurationData syncConfigData, string[] scopeTables, ScopeTableCollection scopeDescription, string dbVersion, CmsVersion? siteVersion)
            :
            base(syncSessionData, syncConfigData, scopeTables, scopeDescription, dbVersion, siteVersion)
        {
            List<string> groupIds = null;
            if (syncSessionData.OptionalScopeFilters.TryGetValue("groupids", out groupIds))
            {
                // Distinct runs before the parse check, so for 12, x, 12, 7 the list keeps 12 and
                // 7; null entries fail long.TryParse and are dropped.
                if ((groupIds != null))
                    _groupIds.AddRange(groupIds.Distinct().Where(id => { long value; return long.TryParse(id, out value); }).ToList());
            }

            _queryBuilder = new GroupsSyncQueryBuilder(_databaseVersion, _siteVersion);
        }


        /// <summary>
        /// Returns modified/tuned Sql Query as string.
        /// </summary>
        protected override string GenerateSQLQueryForTable(ScopeTable ti, FilterScript script)
        {
            var strGroupsSyncQuery = string.Empty;

            if (_groupIds != null && _groupIds.Count > 0)
            {
                var stringBuilder = new StringBuilder();
                // No quoting or escaping is applied; ids 12 and 7 are joined as 12,7.
                for (int i = 0; i < _groupIds.Count; i++)
                {
                    if (i == 0)
                    {
                        stringBuilder.Append(_groupIds[i]);
                    }
                    else
                    {
                        stringBuilder.Append("," + _groupIds[i]);
                    }
                }
                string strGroupIds = stringBuilder.ToString();

                //tunning the main Sql query for groups.
                strGroupsSyncQuery = _queryBuilder.GenerateGroupsSyncQuery(ti.Name.ToLower(), script.ActualQuery, strGroupIds);
            }
            // string.Empty when no valid ids were found, so a filter made only of non-numeric ids
            // yields no query.
            return strGroupsSyncQuery;
        }

        #endregion
    }
}
