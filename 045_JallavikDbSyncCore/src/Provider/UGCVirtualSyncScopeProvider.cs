/*
 * Builds the sync query for user-generated content tables by handing each table's lowercased name
 * and the script's query to a query builder created from the base class's database and site
 * versions. It reads no scope filters.
 */
namespace Jallavik.DbSync.Core.Provider
{
    using System;
    using Script;
    using FileSync.Common;

    [Serializable]
    internal class UGCVirtualSyncScopeProvider : BaseVirtualSyncScopeProvider
    {
        #region C# Scope Provider Methods
        /// <summary>
        /// Created once in the constructor and reused for every table.
        /// </summary>
        UserGeneratedContentSyncQueryBuilder _queryBuilder;
        /// <summary>
        /// Init of UGCVirtualSyncScopeProvider
        /// </summary>
        internal UGCVirtualSyncScopeProvider(SyncSessionData syncSessionData, ConfigurationData syncConfigData, string[] scopeTables, ScopeTableCollection scopeDescription, string dbVersion, CmsVersion? siteVersion)
            :
            base(syncSessionData, syncConfigData, scopeTables, scopeDescription, dbVersion, siteVersion)
        {
            _queryBuilder = new UserGeneratedContentSyncQueryBuilder(_databaseVersion, _siteVersion);
        }


        /// <summary>
        /// Returns modified/tuned Sql Query as string.
        /// </summary>
        protected override string GenerateSQLQueryForTable(ScopeTable ti, FilterScript script)
        {
            //tunning the main Sql query.
            var strUGCSyncQuery = _queryBuilder.GenerateUserGeneratedContentSyncQuery(ti.Name.ToLower(), script.ActualQuery);

            // Unlike the id-filtered providers there is no empty-filter case here; the result is
            // whatever the builder returns for the table.
            return strUGCSyncQuery;
        }

        #endregion
    }
}
