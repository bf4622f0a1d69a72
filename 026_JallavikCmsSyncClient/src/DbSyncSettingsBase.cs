/*
 * Holds the database sync settings as settable properties whose defaults are set in the
 * constructor, and declares nested enums, one of which types RemoteSqlConnection.
 */
using System;
using Jallavik.Cms.Sync.Client;

namespace Jallavik.Cms.Sync.Client
{
    public class DbSyncSettingsBase
    {
        /// <summary>
        /// A new instance starts with id 0, proxy as the remote connection mode, encryption off, an
        /// empty backup device, and every numeric option at zero except the cache size.
        /// </summary>
        public DbSyncSettingsBase()
        {
            this.Id = 0;
            this.MemoryDataCacheSize = 32768;
            this.RemoteSqlConnection= SqlConnection.Proxy;
            this.ApplicationTranscationSize = 0;
            this.ScriptEncryption = false;
            this.CollisionAction = 0;
            this.BackUpAction = 0;
            this.BackUpDevice = string.Empty;
        }

        #region Data Properties

        public Int64 Id { get; set; }
        public int MemoryDataCacheSize { get; set; }
        public SqlConnection RemoteSqlConnection { get; set; }
        public Int64 ApplicationTranscationSize { get; set; }
        public bool ScriptEncryption { get; set; }
        public Int64 CollisionAction { get; set; }
        public Byte BackUpAction { get; set; }
        public string BackUpDevice { get; set; }

        #endregion  Data Properties

        #region Enums

        /// <summary>
        /// Each member is its own bit, so members combine with bitwise OR; for example Users |
        /// MetaData gives 5, and None (0) means no bits are set.
        /// </summary>
        [Flags()]
        public enum DbSyncCollisionAction
        {
            None = 0,
            Users = 1,
            Folders = 2,
            MetaData = 4,
            EmailMessages = 8,
            UrlAliases = 16,
            TagEntries = 32,
            Statistics = 64,
            RegenerateTags = 128,
            TaxonomyCounts = 256,
            PriceEntries = 512,
            MultiSiteStatgingUrls = 1024,
            Menus = 2048,
            ClearCacheonTables = 4096
        }

        public enum SqlConnection
        {
            AutoDetect = 0,
            Direct = 1,
            Proxy = 2
        }

        public enum BackupAction
        {
            None = 0,
            FullSync=1,
            InitialSync=2
        }

        #endregion  Enums
	}
}
