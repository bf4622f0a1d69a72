/*
 * Produces the incremental-change query for user-generated content with no optional filter. The
 * query depends only on the lowercased table name and the filter script's query, both passed to
 * UserGeneratedContentSyncQueryBuilder.
 */
using System;

using Jallavik.DbSync.Core.Script;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core.Provider
{
    internal class UGCParallelSyncScopeProvider : BaseParallelSyncProvider
    {
        #region members

        private UserGeneratedContentSyncQueryBuilder _queryBuilder;

        #endregion members

        internal UGCParallelSyncScopeProvider(SyncSessionData syncSessionData,
                                              ConfigurationData syncConfigData,
                                              string[] scopeTables,
                                              ScopeTableCollection scopeDescription,
                                              String dbVersion,
                                              CmsVersion? siteVersion)
            : base(syncSessionData, syncConfigData, scopeTables, scopeDescription, dbVersion, siteVersion)
        {
            this._queryBuilder = new UserGeneratedContentSyncQueryBuilder(_databaseVersion, this._siteVersion);
        }

        protected override String GenerateSQLQueryForTable(ScopeTable ti, FilterScript script)
        {
            // The builder's result is returned unchanged, so an empty result is still rejected by
            // the base class.
            return this._queryBuilder.GenerateUserGeneratedContentSyncQuery(ti.Name.ToLower(), script.ActualQuery);
        }
    }
}
