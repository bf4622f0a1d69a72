/*
 * Builds a collection-filtered sync query for each scope table. The constructor reads the
 * "collectionids" entry of the session's optional scope filters, keeps its distinct values and
 * creates the query builder from the database and site versions held by the base class.
 * GenerateSQLQueryForTable then turns the stored ids into a quoted SQL list and passes it, with
 * the lowercased table name and the script's query, to that builder.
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
    internal class CollectionVirtualSyncScopeProvider : BaseVirtualSyncScopeProvider
    {
        CollectionSyncQueryBuilder _queryBuilder;
        /// <summary>
        /// Starts empty, so when the filter key is absent or maps to null no ids are stored and
        /// every table gets an empty query string.
        /// </summary>
        List<string> _collectionIds = new List<string>();

        /// <summary>
        /// Init of CollectionVirtualSyncScopeProvider
        /// </summary>
        public CollectionVirtualSyncScopeProvider(SyncSessionData syncSessionData, ConfigurationData syncConfigData, string[] scopeTables, ScopeTableCollection scopeDescription, string dbVersion, CmsVersion? siteVersion)
            :
            base(syncSessionData, syncConfigData, scopeTables, scopeDescription, dbVersion, siteVersion)
        {
            List<string> collectionIds = null;
            // TryGetValue leaves collectionIds null when the key is missing, and a null list
            // stored under the key is skipped as well.
            if (syncSessionData.OptionalScopeFilters.TryGetValue("collectionids", out collectionIds))
            {
                if ((collectionIds != null))
                    _collectionIds.AddRange(collectionIds.Distinct().ToList());
            }

            // Uses the database and site versions from the base class, so it is created after the
            // base constructor has run.
            _queryBuilder = new CollectionSyncQueryBuilder(_databaseVersion, _siteVersion);
        }


        /// <summary>
        /// Returns modified/tuned Sql Query as string.
        /// </summary>
        protected override string GenerateSQLQueryForTable(ScopeTable ti, FilterScript script)
        {
            var strCollectionSyncQuery = string.Empty;

            if (_collectionIds != null && _collectionIds.Count > 0)
            {
                var stringBuilder = new StringBuilder();
                for (int i = 0; i < _collectionIds.Count; i++)
                {
                    // Null ids become empty literals and each single quote is doubled so the id
                    // stays one SQL string literal; ids a and o'b give 'a','o''b'.
                    string collectionId = (_collectionIds[i] ?? string.Empty).Replace("'", "''");
                    if (i == 0)
                    {
                        stringBuilder.Append("'" + collectionId + "'");
                    }
                    else
                    {
                        stringBuilder.Append(",'" + collectionId + "'");
                    }
                }
                string strCollectionIds = stringBuilder.ToString();

                //tunning the main Sql query for collections.
                strCollectionSyncQuery = _queryBuilder.GenerateCollectionSyncQuery(ti.Name.ToLower(), script.ActualQuery, strCollectionIds);
            }
            // string.Empty when no ids are stored; otherwise whatever the builder returns.
            return strCollectionSyncQuery;
        }

    }
}
