/*
 * Adds persistence to the sync settings: Save hands this object to the shared data provider's
 * Update, and the static GetItem asks that same provider for the settings with a given id.
 */
namespace Jallavik.Cms.Sync.Client
{
    using System;

    public class DbSyncSettings : DbSyncSettingsBase
    {
        /// <summary>
        /// Sets the same defaults as the base constructor, which runs first.
        /// </summary>
        public DbSyncSettings()
        {
            this.Id = 0;
            this.MemoryDataCacheSize = 32768;
            this.RemoteSqlConnection = SqlConnection.Proxy;
            this.ApplicationTranscationSize = 0;
            this.ScriptEncryption = false;
            this.CollisionAction = 0;
            this.BackUpAction = 0;
            this.BackUpDevice = string.Empty;
        }

        public void Save()
        {
            ISyncDataProvider proxy = DataProviderFactory.Create();
            var settingsProxy = ServiceProxyFactory.Create();

            proxy.Update(this);
        }

        public static DbSyncSettings GetItem(Int64 id)
        {
            ISyncDataProvider proxy = DataProviderFactory.Create();

            return proxy.GetItem(id);
        }
    }
}
