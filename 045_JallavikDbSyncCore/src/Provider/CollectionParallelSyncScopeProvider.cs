/*
 * Produces the incremental-change query for a scope filtered by collection ids. The constructor
 * reads the distinct values of the "collectionids" optional filter. GenerateSQLQueryForTable turns
 * them into a quoted, comma-separated SQL list and passes it to CollectionSyncQueryBuilder,
 * together with the lowercased table name and the filter script's query. With no ids it returns an
 * empty string, which the base class reports as an exception.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using Jallavik.DbSync.Core.Script;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core.Provider
{
    internal class CollectionParallelSyncScopeProvider : BaseParallelSyncProvider
    {
        #region members

        private CollectionSyncQueryBuilder _queryBuilder;

        /// <summary>
        /// For Collection Ids
        /// </summary>
        private List<string> _collectionIds = new List<string>();

        #endregion members

        public CollectionParallelSyncScopeProvider(SyncSessionData syncSessionData,
                                                   ConfigurationData syncConfigData,
                                                   string[] scopeTables,
                                                   ScopeTableCollection scopeDescription,
                                                   String dbVersion,
                                                   CmsVersion? siteVersion)
            : base(syncSessionData, syncConfigData, scopeTables, scopeDescription, dbVersion, siteVersion)
        {
            List<string> filters = null;
            // A missing key or a null list leaves _collectionIds empty.
            if (syncSessionData.OptionalScopeFilters.TryGetValue("collectionids", out filters) && filters != null)
            {
                // Distinct drops exact duplicates only, so "A" and "a" are both kept.
                _collectionIds.AddRange(filters.Distinct().ToList());
            }
            _queryBuilder = new CollectionSyncQueryBuilder(_databaseVersion, _siteVersion);
        }

        protected override String GenerateSQLQueryForTable(ScopeTable ti, FilterScript script)
        {
            string query = String.Empty;

            if (_collectionIds != null && _collectionIds.Count() > 0)
            {
                var sb = new StringBuilder();
                for (int i = 0; i < _collectionIds.Count(); i++)
                {
                    // A null id becomes an empty quoted value, and each single quote is doubled.
                    // For example, ids abc and O'Neil become 'abc','O''Neil'.
                    string id = (_collectionIds[i] ?? String.Empty).Replace("'", "''");
                    if (0 == i)
                    {
                        sb.Append("'" + id + "'");
                    }
                    else
                    {
                        sb.Append(",'" + id + "'");
                    }
                }

                string collectionIdsString = sb.ToString();

                // The lowercased table name is passed on, so the table's casing in the scope
                // description does not reach the builder.
                query = this._queryBuilder.GenerateCollectionSyncQuery(ti.Name.ToLower(), script.ActualQuery, collectionIdsString);
            }

            return query;
        }
    }
}
