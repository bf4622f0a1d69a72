/*
 * Stores and reads named sync scopes through the data provider that DataProviderFactory.Create
 * returns, with a fresh provider obtained in each method. Save is the only writer: it brackets the
 * add-or-update between two LoadBaseTableByScope calls, Remove first and Add after, so that order
 * must be kept. The static getters pass straight through to the provider.
 */
namespace Jallavik.Cms.Sync.Client
{
    using System.Collections.Generic;

    using Jallavik.FileSync.Common;

    public class ScopeConfiguration
    {
        public string Name { get; set; }

        public List<string> Tables { get; set; }

        public string Description { get; set; }

        public bool SyncEnabled { get; set; }

        /// <summary>
        /// Name is the lookup key; the result is whatever add or update returns, so the initial new
        /// instance is always replaced. If either provider call throws, the closing Add call is not
        /// reached.
        /// </summary>
        public ScopeConfiguration Save()
        {
            var scope = new ScopeConfiguration();

            //// Disable Schema Change Triggers Before Adding or Updating Scope Values
            LoadBaseTableByScope(SyncScopeModel.Remove, null);

            var syncDataProvider = DataProviderFactory.Create();

            // A null lookup for Name means no scope exists yet and it is added; any other result
            // means this object updates the stored one.
            if (syncDataProvider.getScopeConfiguration(Name) == null)
            {
                scope = syncDataProvider.addScopeConfiguration(this);
            }
            else
            {
                scope = syncDataProvider.updateScopeConfiguration(this);
            }

            //// Turn Schema Change Triggers Back On After Adding or Updating Scope Values
            LoadBaseTableByScope(SyncScopeModel.Add, null);

            return scope;
        }

        public static ScopeConfiguration GetScopeConfiguration(string name)
        {
            var syncDataProvider = DataProviderFactory.Create();

            return syncDataProvider.getScopeConfiguration(name);
        }

        public static List<ScopeConfiguration> GetScopeConfigurations()
        {
            var syncDataProvider = DataProviderFactory.Create();

            return syncDataProvider.getScopeConfigurations();
        }

        /// <summary>
        /// Passes entityIdHashKey through unchanged; Save passes null for it in both of its calls.
        /// </summary>
        public static void LoadBaseTableByScope(SyncScopeModel modelToLoad, string entityIdHashKey)
        {
            var syncDataProvider = DataProviderFactory.Create();

            syncDataProvider.LoadBaseTablesByScopeModel(modelToLoad, entityIdHashKey);
        }
    }
}
