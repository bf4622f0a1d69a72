using System;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// A data transfer object containing the sync profile settings for synching a host's physical folder.
    /// </summary>
    [Serializable]
    [DataContract]
    public class FolderSyncProfile
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public FolderSyncProfile()
        {
            // As in FileSyncConfiguration, the filter is always created and can only be changed in
            // place.
            ScopeFilter = new FileSyncScopeFilter();
        }

        /// <summary>
        /// Absolute path of the service host's content root folder.
        /// </summary>
        [DataMember]
        public string LocalFolderPath { get; set; }
        /// <summary>
        /// Absolute / UNC path of the service node's content root folder.
        /// </summary>
        [DataMember]
        public string RemoteFolderPath { get; set; }

        /// <summary>
        /// Determines which folder in the synced profile's folder hierarchy represents the localhost's content root folder.
        /// </summary>
        /// <remarks>Should be used in partial sync server environments.</remarks>
        [DataMember]
        public SyncedFolder? BaseSiteFolder { get; set; }

        /// <summary>
        /// Rules to include or exclude folders by name.
        /// </summary>
        [DataMember]
        public FileSyncScopeFilter ScopeFilter { get; internal set; }
    }
}
