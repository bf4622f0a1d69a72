/*
 * Produces the incremental-change query for a scope filtered by user ids. The constructor keeps
 * the distinct "userids" filter values that parse as a long. GenerateSQLQueryForTable joins them
 * unquoted with commas for UsersSyncQueryBuilder, together with the lowercased table name and the
 * filter script's query. No valid ids means an empty string, which the base class then turns into
 * an exception.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using Jallavik.DbSync.Core.Script;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core.Provider
{
    internal class UsersParallelSyncScopeProvider : BaseParallelSyncProvider
    {
        #region members

        private UsersSyncQueryBuilder _queryBuilder;

        /// <summary>
        /// For User Ids
        /// </summary>
        private List<string> _userIds = new List<string>();

        #endregion members

        internal UsersParallelSyncScopeProvider(SyncSessionData syncSessionData,
                                                ConfigurationData syncConfigData,
                                                string[] scopeTables,
                                                ScopeTableCollection scopeDescription,
                                                String dbVersion,
                                                CmsVersion? siteVersion)
            : base(syncSessionData, syncConfigData, scopeTables, scopeDescription, dbVersion, siteVersion)
        {
            List<string> filters = null;
            // A missing key or a null list leaves _userIds empty.
            if (syncSessionData.OptionalScopeFilters.TryGetValue("userids", out filters) && filters != null)
            {
                // Non-numeric values are dropped after Distinct. For example, ["4","bob","4","10"]
                // becomes 4 and 10, and a signed value such as "-1" still passes long.TryParse.
                _userIds.AddRange(filters.Distinct().Where(id => { long number; return long.TryParse(id, out number); }).ToList());
            }
            this._queryBuilder = new UsersSyncQueryBuilder(_databaseVersion, this._siteVersion);
        }

        protected override String GenerateSQLQueryForTable(ScopeTable ti, FilterScript script)
        {
            string query = String.Empty;

            if (_userIds != null && _userIds.Count() > 0)
            {
                var idConstruct = new StringBuilder();
                for (int i = 0; i < _userIds.Count(); i++)
                {
                    // Ids are written without quotes, so the numeric filter above is what keeps
                    // this list to digits and signs. For 4 and 10 it gives 4,10.
                    if (0 == i)
                    {
                        idConstruct.Append(_userIds[i]);
                    }
                    else
                    {
                        idConstruct.Append("," + _userIds[i]);
                    }
                }
                // The lowercased table name and the joined id string go to the builder.
                query = this._queryBuilder.GenerateUsersSyncQuery(ti.Name.ToLower(), script.ActualQuery, idConstruct.ToString());
            }

            return query;
        }
    }
}
