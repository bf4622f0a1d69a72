using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

using Jallavik.DbSync.Core.Enum;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    /// <summary>What a database sync session is asked to do (DataSyncRequest adds the profile and addresses).</summary>
    [Serializable]
    [DataContract]
    public class SyncSessionParam
    {
        public SyncSessionParam()
        {
            this.OptionalScopeFilters = new Dictionary<string, List<string>>();
        }

        [DataMember]
        public SyncScopeProvider SyncScopeProvider { get; set; }

        [DataMember]
        public Direction Direction { get; set; }

        [DataMember]
        public ConflictPolicy ConflictPolicy { get; set; }

        /// <summary>The CMS version string of the site.</summary>
        [DataMember]
        public string Version { get; set; }

        [DataMember]
        public bool? IsInitialSync { get; set; }

        [DataMember]
        public bool ForceInitialSync { get; set; }

        /// <summary>Filter name (such as "folderids") to its values.</summary>
        [DataMember]
        public Dictionary<string, List<string>> OptionalScopeFilters { get; set; }
    }

    /// <summary>The session of one database: the request's settings and the connection to use.</summary>
    [Serializable]
    [DataContract]
    public class SyncSessionData : SyncSessionParam
    {
        public SyncSessionData()
        {
            this.InstanceId = Guid.NewGuid();
        }

        /// <summary>Identifies the session (the conflicts it logs are kept under it).</summary>
        [DataMember]
        public Guid InstanceId { get; set; }

        [DataMember]
        public string ScopeName { get; set; }

        [DataMember]
        public string ConnectionString { get; set; }

        /// <summary>Seconds.</summary>
        [DataMember]
        public int ConnectionTimeout { get; set; }

        [DataMember]
        public CmsVersion LocalSiteVersion { get; set; }

        /// <summary>The table a bulk insert works on.</summary>
        [DataMember]
        public string TableName { get; set; }

        /// <summary>The batch a bulk insert works on.</summary>
        [DataMember]
        public int BatchIndex { get; set; }
    }

    /// <summary>The sync configuration a database holds.</summary>
    [Serializable]
    [DataContract]
    public class ConfigurationData
    {
        [DataMember]
        public int TombstonePeriod { get; set; }

        [DataMember]
        public TombstoneUnit TombstoneUnit { get; set; }

        /// <summary>Kilobytes.</summary>
        [DataMember]
        public uint MemoryDataCacheSize { get; set; }

        /// <summary>Kilobytes.</summary>
        [DataMember]
        public uint ApplicationTransactionSize { get; set; }

        /// <summary>How the other database is reached; Auto lets the sync probe it.</summary>
        [DataMember]
        public ConnectionMode ConnectionMode { get; set; }

        /// <summary>Above 0, the databases are backed up before a sync.</summary>
        [DataMember]
        public int BackupOption { get; set; }
    }

    /// <summary>What a database says about itself before a sync: its versions, scope and server index.</summary>
    [Serializable]
    [DataContract]
    public class SyncServerData
    {
        public SyncServerData()
        {
            this.ConfigData = new ConfigurationData();
            this.ScopeTable = new string[0];
            this.ScopeDescription = new ScopeTableCollection();
        }

        [DataMember]
        public ConfigurationData ConfigData { get; set; }

        [DataMember]
        public string DatabaseVersion { get; set; }

        [DataMember]
        public string CMSVersion { get; set; }

        [DataMember]
        public string ProductVersion { get; set; }

        [DataMember]
        public string ScopeName { get; set; }

        [DataMember]
        public Guid ScopeId { get; set; }

        [DataMember]
        public string[] ScopeTable { get; set; }

        /// <summary>The columns of the scope's tables (empty before the scope is described).</summary>
        [DataMember]
        public ScopeTableCollection ScopeDescription { get; set; }

        /// <summary>Identifies the database itself, so a sync of a database with itself is refused.</summary>
        [DataMember]
        public Guid DatabaseGuid { get; set; }

        [DataMember]
        public bool NeedsScope { get; set; }

        [DataMember]
        public int ServerIndex { get; set; }

        [DataMember]
        public int MaxIndex { get; set; }

        [DataMember]
        public int BatchSize { get; set; }

        [DataMember]
        public long MinActiveRowVersion { get; set; }

        [DataMember]
        public bool IsolationEnabled { get; set; }

        [DataMember]
        public bool HasAccess { get; set; }

        [DataMember]
        public string Error { get; set; }
    }
}
