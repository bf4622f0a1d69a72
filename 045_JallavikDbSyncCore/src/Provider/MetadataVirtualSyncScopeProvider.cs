/*
 * Gives each scope table the query its filter script builds, with no filtering. It reads no scope
 * filters and keeps no state of its own beyond the base class.
 */
namespace Jallavik.DbSync.Core.Provider
{
    using System;
    using Script;
    using FileSync.Common;

    [Serializable]
    internal class MetadataVirtualSyncScopeProvider : BaseVirtualSyncScopeProvider
    {
        #region C# Scope Provider Methods
        /// <summary>
        /// Init of MetadataVirtualSyncScopeProvider
        /// </summary>
        internal MetadataVirtualSyncScopeProvider(SyncSessionData syncSessionData, ConfigurationData syncConfigData, string[] scopeTables, ScopeTableCollection scopeDescription, string dbVersion, CmsVersion? siteVersion)
            :
            base(syncSessionData, syncConfigData, scopeTables, scopeDescription, dbVersion, siteVersion)
        {
        }

        /// <summary>
        /// The table's query as the script builds it, unfiltered.
        /// </summary>
        protected override string GenerateSQLQueryForTable(ScopeTable ti, FilterScript script)
        {
            // The result depends only on the script, so every table's query comes through exactly
            // as ActualQuery holds it.
            return script.ActualQuery;
        }

        #endregion
    }
}
