using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// Provides the name of the sending server and the listing of all receiving servers in the load balance group.
    /// </summary>
    [Serializable]
    [DataContract]
    public class LoadBalancerESyncProfile
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public LoadBalancerESyncProfile()
        {
            // The lists start empty so callers can add to them without a null check. Their setters
            // are internal, so outside code can fill them but not replace them.
            SyncedFolders = new List<LoadBalancerSyncedFolder>();
            ReceivingServerNames = new List<string>();
        }

        /// <summary>
        /// Name of the physical sending server.
        /// </summary>
        [DataMember]
        public string SendingServerName { get; internal set; }
        /// <summary>
        /// Names of every physical server within the load balance group.
        /// </summary>
        [DataMember]
        public List<string> ReceivingServerNames { get; internal set; }
        /// <summary>
        /// Every folder that E-Sync synced, absolute paths.
        /// </summary>
        [DataMember]
        public List<LoadBalancerSyncedFolder> SyncedFolders { get; internal set; }
        /// <summary>
        /// Physical path of the sending server's content root folder.
        /// </summary>
        [DataMember]
        public string SendingSitePhysicalPath { get; internal set; }
        /// <summary>
        /// Physical path of the receiving server's content root folder.
        /// </summary>
        [DataMember]
        public string ReceivingSitePhysicalPath { get; internal set; }
    }

    /// <summary>
    /// Provides information about synced folders in a load balance group.
    /// </summary>
    [Serializable]
    [DataContract]
    public class LoadBalancerFileWatcherProfile
    {
        /// <summary>
        /// Initializes the LoadBalancerFileWatcherProfile.
        /// </summary>
        public LoadBalancerFileWatcherProfile()
        {
            // The lists start empty. This profile counts as the sync source only when
            // SendingServerName is set, not when these lists hold entries.
            SyncedFiles = new List<string>();
            SyncedFolders = new List<string>();
            ReceivingServerNames = new List<string>();
        }

        /// <summary>
        /// Name of the physical sending server.
        /// </summary>
        [DataMember]
        public string SendingServerName { get; internal set; }
        /// <summary>
        /// Names of every physical server within the load balance group.
        /// </summary>
        [DataMember]
        public List<string> ReceivingServerNames { get; internal set; }
        /// <summary>
        /// Every folder that the File Watcher Service synced, absolute paths.
        /// </summary>
        [DataMember]
        public List<string> SyncedFolders { get; internal set; }
        /// <summary>
        /// Every file that the File Watcher Service synced, absolute paths.
        /// </summary>
        [DataMember]
        public List<string> SyncedFiles { get; internal set; }
    }
}
