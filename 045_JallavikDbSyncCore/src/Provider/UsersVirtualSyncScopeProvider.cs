/*
 * Builds a user-filtered sync query for each scope table from numeric user ids. The constructor
 * takes the "userids" scope filter, keeps the distinct values that parse as long and creates the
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
    internal class UsersVirtualSyncScopeProvider : BaseVirtualSyncScopeProvider
    {
        UsersSyncQueryBuilder _queryBuilder;
        /// <summary>
        /// Holds only ids that passed long.TryParse, so they can be written into SQL unquoted.
        /// </summary>
        List<string> _userIds = new List<string>();

        #region C# Scope Provider Methods
        /// <summary>
        /// Init of UsersVirtualSyncScopeProvider
        /// </summary>
        internal UsersVirtualSyncScopeProvider(SyncSessionData syncSessionData, ConfigurationData syncConfigData, string[] scopeTables, ScopeTableCollection scopeDescription, string dbVersion, CmsVersion? siteVersion)
            :
            base(syncSessionData, syncConfigData, scopeTables, scopeDescription, dbVersion, siteVersion)
        {
            List<string> userIds = null;
            // Distinct runs before the parse check, so 42, bob, 42, 8 keeps 42 and 8; null entries
            // fail TryParse and are dropped.
            if (syncSessionData.OptionalScopeFilters.TryGetValue("userids", out userIds))
            {
                if ((userIds != null))
                   _userIds.AddRange(userIds.Distinct().Where(id => { long value; return long.TryParse(id, out value); }).ToList());
            }

            _queryBuilder = new UsersSyncQueryBuilder(_databaseVersion, _siteVersion);
        }


        /// <summary>
        /// Returns modified/tuned Sql Query as string.
        /// </summary>
        protected override string GenerateSQLQueryForTable(ScopeTable ti, FilterScript script)
        {
            var strUserSyncQuery = string.Empty;

            if (_userIds != null && _userIds.Count > 0)
            {
                var stringBuilder = new StringBuilder();
                // No quoting or escaping is applied; ids 42 and 8 are joined as 42,8.
                for (int i = 0; i < _userIds.Count; i++)
                {
                    if (i == 0)
                    {
                        stringBuilder.Append(_userIds[i]);
                    }
                    else
                    {
                        stringBuilder.Append("," + _userIds[i]);
                    }
                }
                string strUserIds = stringBuilder.ToString();

                //tunning the main Sql query for users.
                strUserSyncQuery = _queryBuilder.GenerateUsersSyncQuery(ti.Name.ToLower(), script.ActualQuery, strUserIds);
            }
            // string.Empty when no valid user ids remain, so a filter of only non-numeric ids
            // yields no query.
            return strUserSyncQuery;
        }

        #endregion

    }
}
