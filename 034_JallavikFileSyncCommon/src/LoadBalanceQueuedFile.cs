namespace Jallavik.FileSync.Common
{
    using System;
    using System.IO;
    using System.Runtime.Serialization;
    using System.Text;
    using Jallavik.Cms.CoreService;

    /// <summary>
    /// Container for a file which Jallavik FileSystemWatcher instance detected that it changed.
    /// 
    /// This container contains the file name and type of change FileSystemWatcher detected (deleted, changed, etc)
    /// </summary>
    [Serializable]
    [DataContract]
    public class LoadBalanceQueuedFile
    {
        /// <summary>
        /// Full file name including the folder path
        /// </summary>
        [DataMember]
        public string FullFileName { get; set; }
        /// <summary>
        /// Full folder path which this file is located
        /// </summary>
        [DataMember]
        public string WatchedFolderFullName { get; set; }
        /// <summary>
        /// Type of watched folder (WidgetConfig, WebDav, etc)
        /// </summary>
        [DataMember]
        public FileWatchedLoadBalancerFolder WatchedFolderType { get; set; }
        /// <summary>
        /// Time event was fired so we can deterimine which one came sooner
        /// </summary>
        [DataMember]
        public System.DateTime eventRaisedTime { get; set; }

        /// <summary>
        /// Simple name of file
        /// </summary>
        [DataMember]
        public string FileSystemEventArgsName { get; set; }
        /// <summary>
        /// Type of file change event (deleted, changed, etc)
        /// </summary>
        [DataMember]
        public WatcherChangeTypes FileWatcherChangeType { get; set; }

        
        /// <summary>
        /// Parameterless constructor for serialization; WatchedFolderFullName stays null until set,
        /// and IsRelated would then throw.
        /// </summary>
        public LoadBalanceQueuedFile()
        {
        }

        public string GetServerName()
        {
            // Returns the machine name of the process calling this, not of the server that queued
            // the file, so on a receiving server it gives that server's name.
            return System.Net.Dns.GetHostName();
        }

        public LoadBalancedFile ToLoadBalancedFileInstance()
        {
            // Only the event fields are copied over; the server name is not part of the result.
            LoadBalancedFile file = new LoadBalancedFile()
            {
                EventReceivedTime = eventRaisedTime,
                FileName = FileSystemEventArgsName,
                FullFileName = FullFileName,
                WatchedFolderFullName = WatchedFolderFullName,
                WatchedFolderType = (FileWatchedLoadBalancedFolder)WatchedFolderType,
                ChangeType = FileWatcherChangeType
            };
            return file;
        }

        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("FullFileName=" + ((String.IsNullOrEmpty(FullFileName)) ? "" : FullFileName));
            sb.Append(", FolderPath=" + (string.IsNullOrEmpty(WatchedFolderFullName) ? "" : WatchedFolderFullName));
            // The enum prints by name, and eventRaisedTime prints in the current culture's format.
            sb.Append(", WatchedFolderType=" + WatchedFolderType.ToString());
            sb.Append(", EventRaisedTime=" + eventRaisedTime.ToString());
            return sb.ToString();
        }

        /// <summary>
        /// True when this host is the profile's receiving or sending server and the watched folder
        /// contains that side's site path. The match ignores case and is by substring, so a path of
        /// C:\site also matches C:\site2. It throws if WatchedFolderFullName or the matching site
        /// path is null.
        /// </summary>
        public bool IsRelated(ILoadBalancingProfile detail)
        {
            return
                // if the work item is for files from sync
                ((String.Compare(GetServerName(), detail.SyncReceivingServerName, true) == 0
                    && WatchedFolderFullName.ToLower().IndexOf(detail.SyncReceivingSitePhysicalPath.ToLower()) > -1)

                 // or from load balancer (this server was originall going to receive them on load balance)
                 || (String.Compare(GetServerName(), detail.SyncSendingServerName, true) == 0
                     && WatchedFolderFullName.ToLower().IndexOf(detail.SyncSendingSitePhysicalPath.ToLower()) > -1));
        }

    }
}
