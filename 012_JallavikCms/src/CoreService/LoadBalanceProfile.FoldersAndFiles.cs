using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// A folder that was synchronized within a load balance group.
    /// </summary>
    [Serializable]
    [DataContract]
    public class LoadBalancerSyncedFolder
    {
        /// <summary>
        /// Where an synchronized folder orginated from.
        /// </summary>
        [DataMember]
        public SyncedFolderSource? FolderSource { get; internal set; }

        /// <summary>
        /// The absolute physical path for a synchronized folder.
        /// </summary>
        [DataMember]
        public string FullName { get; internal set; }
    }

    /// <summary>
    /// A file that was synchronized within a load balance group.
    /// </summary>
    [Serializable]
    [DataContract]
    public class LoadBalancedFile
    {
        /// <summary>
        /// The fully qualified path name of the changed file.
        /// </summary>
        [DataMember]
        public string FullFileName { get; internal set; }

        /// <summary>
        /// Filename of the changed file.
        /// </summary>
        [DataMember]
        public string FileName { get; internal set; }

        /// <summary>
        /// Physical path of the watched folder which contains the changed file.
        /// </summary>
        [DataMember]
        public string WatchedFolderFullName { get; internal set; }

        /// <summary>
        /// Determines if the changed file was referenced within the Content, Assets, or Templates folder.
        /// </summary>
        [DataMember]
        public FileWatchedLoadBalancedFolder? WatchedFolderType { get; internal set; }

        /// <summary>
        /// Describes how a file was modified for delete, edit, create, or rename operations.
        /// </summary>
        [DataMember]
        public WatcherChangeTypes? ChangeType { get; internal set; }

        /// <summary>
        /// DateTime value indicating when the last update to the file was applied.
        /// </summary>
        [DataMember]
        public DateTime? EventReceivedTime { get; internal set; }
    }

    /// <summary>
    /// Provides metadata about the files and folders that were synchronized in a load balance group.
    /// </summary>
    [Serializable]
    [DataContract]
    public class LoadBalanceProfile
    {
        /// <summary>
        /// Initializes the LoadBalanceProfile.
        /// </summary>
        public LoadBalanceProfile()
        {
            // Both profiles always exist after construction, so the Initiated checks can read
            // SendingServerName without a null check. A deserialized instance may not run this
            // constructor, though.
            ESyncProfile = new LoadBalancerESyncProfile();
            FileWatcherProfile = new LoadBalancerFileWatcherProfile();
        }

        /// <summary>
        /// Calculates the sending server name based upon if the sync operation was from a file watcher operation 
        /// or if the sync operation was initiated from an e-sync operation.
        /// </summary>
        public string GetSendingServerName()
        {
            // An ESync sending server name takes precedence. The file watcher profile is used
            // whenever the ESync name is null or empty, even if that one is empty too, so the
            // result can be null or empty.
            string sendingServerName;
            if (InitiatedByESync())
            {
                sendingServerName = ESyncProfile.SendingServerName;
            }
            else
            {
                sendingServerName = FileWatcherProfile.SendingServerName;
            }
            return sendingServerName;
        }

        /// <summary>
        /// Gets the list of receiving server names based upon if the sync operation was from a file watcher operation 
        /// or if the sync operation was initiated from an e-sync operation.
        /// </summary>
        public List<string> GetReceivingServerNames()
        {
            // The same precedence as GetSendingServerName applies. The returned list is the
            // profile's own instance, so changes made by the caller show up in that profile.
            List<string> receivingServerNames;
            if (InitiatedByESync())
            {
                receivingServerNames = ESyncProfile.ReceivingServerNames;
            }
            else
            {
                receivingServerNames = FileWatcherProfile.ReceivingServerNames;
            }
            return receivingServerNames;
        }

        /// <summary>
        /// Determines if the sync was from a file watcher operation.
        /// </summary>
        public bool InitiatedByFileWatcher()
        {
            // Both this and InitiatedByESync can be true at once. In that case
            // GetSendingServerName and GetReceivingServerNames still report the ESync side.
            return !String.IsNullOrEmpty(FileWatcherProfile.SendingServerName);
        }

        /// <summary>
        /// Determines if the sync operation was from an ESync operation.
        /// </summary>
        public bool InitiatedByESync()
        {
            return !String.IsNullOrEmpty(ESyncProfile.SendingServerName);
        }

        /// <summary>
        /// Contains metadata about the sync operation from an ESync operation.
        /// </summary>
        [DataMember]
        public LoadBalancerESyncProfile ESyncProfile { get; internal set; }

        /// <summary>
        /// Contains metadata about the sync operation from a file watcher operation.
        /// </summary>
        [DataMember]
        public LoadBalancerFileWatcherProfile FileWatcherProfile { get; internal set; }
    }
}
