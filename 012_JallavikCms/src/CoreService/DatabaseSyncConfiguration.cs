using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// A data transfer object containing the configuration details for a database sync operation.
    /// </summary>
    [Serializable]
    [DataContract]
    public class DatabaseSyncConfiguration
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public DatabaseSyncConfiguration()
        {
            // The scope list starts empty so scopes can be added directly.
            SelectedSyncScopes = new List<JallavikDatabaseSyncScope>();
        }

        /// <summary>
        /// Jallavik Database Sync Scopes to include in the database sync.
        /// </summary>
        [DataMember]
        public List<JallavikDatabaseSyncScope> SelectedSyncScopes { get; set; }

        /// <summary>
        /// False indicates that database synchronization should be skipped.
        /// </summary>
        [DataMember]
        public bool? SyncDatabase { get; set; }
    }
}
