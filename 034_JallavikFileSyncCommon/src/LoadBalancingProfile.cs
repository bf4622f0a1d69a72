/*
 * Describes one load-balancing transfer in one of two modes, chosen by the constructor used. The
 * profile constructor copies the sending and receiving servers, site paths and folders from a sync
 * profile. The queue constructor records this host as the sender and collects the distinct folders
 * and files from queued changes. The mode is read back only from LBWorkQueueSendingServerName:
 * when it is empty the instance counts as a sync-profile call. Initialize runs last in each
 * constructor, so the three lists are never null afterward. ToLoadBalanceProfileInstance maps both
 * halves onto a CoreService profile.
 */
namespace Jallavik.FileSync.Common
{
    using System.Collections.Generic;
    using Jallavik.Sync.Framework;
    using System.Net;
    using System.Linq;
    using System.Runtime.Serialization;

    [System.Serializable]
    [DataContract]
    public class LoadBalancingProfile :  ILoadBalancingProfile
    {

        /// <summary>
        /// Sets no server names, so IsFromESyncCall returns true for this instance.
        /// </summary>
        public LoadBalancingProfile()
        {
            Initialize();
        }

        public LoadBalancingProfile(ISyncProfileActions profile, List<FolderToSync> foldersSynced)
        {
            // With a null profile the names and paths stay null, and Initialize still supplies an
            // empty SyncingFolders.
            if (profile != null)
            {
                this.SyncReceivingServerName = profile.SyncReceivingServerName;
                this.SyncSendingServerName = profile.SyncSendingServerName;
                this.SyncReceivingSitePhysicalPath = profile.SyncReceivingSitePhysicalPath;
                this.SyncSendingSitePhysicalPath = profile.SyncSendingSitePhysicalPath;
                this.SyncingFolders = profile.GetSyncingFolderPaths(foldersSynced);
            }
            // Runs after the copy, so a null returned by GetSyncingFolderPaths becomes an empty
            // list.
            Initialize();
        }

        /// <summary>
        /// Calls Initialize, so a null queueData still leaves both LBWorkQueue lists and
        /// SyncingFolders empty rather than null.
        /// </summary>
        public LoadBalancingProfile(List<LoadBalanceQueuedFile> queueData)
        {
            // A non-empty host name here is what makes IsFromESyncCall return false and
            // IsFromRemoteLoadBalancer return true.
            LBWorkQueueSendingServerName = Dns.GetHostName();

            if (queueData != null)
            {
                // Distinct uses case-sensitive string equality. Three queued files in two folders
                // give 2 folders and 3 files, but "C:\A" and "c:\a" are both kept.
                this.LBWorkQueueUniqueFolders = queueData.Select(p => p.WatchedFolderFullName).Distinct().ToList();
                this.LBWorkQueueUniqueFiles = queueData.Select(p => p.FullFileName).Distinct().ToList();
            }
            Initialize();
        }
        /// <summary>
        /// Fills only lists that are still null, so lists set by a constructor are kept.
        /// </summary>
        private void Initialize()
        {
            if (LBWorkQueueUniqueFolders == null)
                LBWorkQueueUniqueFolders = new List<string>();

            if (LBWorkQueueUniqueFiles == null)
                LBWorkQueueUniqueFiles = new List<string>();

            if (SyncingFolders == null)
                SyncingFolders = new List<SyncingFolderPath>();
        }

        /// <summary>
        /// Works of of the condition set in type of instance constructor which was used when instance created
        /// </summary>
        /// <returns></returns>
        public string GetSendingServerName()
        {
            // The choice depends on LBWorkQueueSendingServerName alone, not on which Sync* fields
            // are filled.
            return IsFromESyncCall() ? this.SyncSendingServerName : this.LBWorkQueueSendingServerName;
        }
        /// <summary>
        /// Works of of the condition set in type of instance constructor which was used when instance created
        /// </summary>
        /// <returns></returns>
        public string GetReceivingServerName()
        {
            // No constructor sets LBWorkQueueReceivingServerName, so in queue mode this is null
            // unless a caller assigns it.
            return  IsFromESyncCall() ? this.SyncReceivingServerName : this.LBWorkQueueReceivingServerName;
            
        }

        public string GetFilesBeingSent()
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            if (IsFromESyncCall())
            {
                // In sync-profile mode the number printed is the count of SyncingFolders entries;
                // three entries give "3 files".
                sb.AppendFormat("{0} files", SyncingFolders.Count);
            }
            else
            {
                // In queue mode two folders and five files give "2 folders, 5 files".
                sb.AppendFormat("{0} folders", LBWorkQueueUniqueFolders.Count);
                sb.AppendFormat(", {0} files", LBWorkQueueUniqueFiles.Count);
            }

            return sb.ToString();

        }

        public bool IsFromRemoteLoadBalancer()
        {
            return !string.IsNullOrEmpty(this.LBWorkQueueSendingServerName);
        }

        /// <summary>
        /// Exact complement of IsFromRemoteLoadBalancer: for any instance, exactly one of the two
        /// returns true.
        /// </summary>
        public bool IsFromESyncCall()
        {
            return string.IsNullOrEmpty(this.LBWorkQueueSendingServerName);
        }

        public Jallavik.Cms.CoreService.LoadBalanceProfile ToLoadBalanceProfileInstance()
        {
            Jallavik.Cms.CoreService.LoadBalanceProfile profile = new Cms.CoreService.LoadBalanceProfile();
            // A receiving name is added only when it is non-empty, so no null or blank name ends
            // up in the list.
            if (!string.IsNullOrEmpty(this.SyncReceivingServerName))
            {
                profile.ESyncProfile.ReceivingServerNames.Add(this.SyncReceivingServerName);
            }
            profile.ESyncProfile.ReceivingSitePhysicalPath = this.SyncReceivingSitePhysicalPath;
            profile.ESyncProfile.SendingServerName = this.SyncSendingServerName;
            profile.ESyncProfile.SendingSitePhysicalPath = this.SyncSendingSitePhysicalPath;
            // SyncingFolders is copied only when it holds at least one folder (Safe.List).
            if (Safe.List(this.SyncingFolders))
            {
                profile.ESyncProfile.SyncedFolders = this.SyncingFolders.Select(p => p.ToSyncedFolderInstance()).ToList();
            }

            if (!string.IsNullOrEmpty(this.LBWorkQueueReceivingServerName))
            {
                profile.FileWatcherProfile.ReceivingServerNames.Add(LBWorkQueueReceivingServerName);
            }
            profile.FileWatcherProfile.SendingServerName = this.LBWorkQueueSendingServerName;
            // The copies are new lists, so later changes to this instance's lists do not reach the
            // returned profile.
            profile.FileWatcherProfile.SyncedFiles = new List<string>(this.LBWorkQueueUniqueFiles);
            profile.FileWatcherProfile.SyncedFolders = new List<string>(this.LBWorkQueueUniqueFolders);

            return profile;
        }

        [DataMember]
        public string SyncSendingServerName { get; set; }
        [DataMember]
        public string SyncReceivingServerName { get; set; }
        [DataMember]
        public List<SyncingFolderPath> SyncingFolders { get; set; }
        [DataMember]
        public string SyncSendingSitePhysicalPath { get; set; }
        [DataMember]
        public string SyncReceivingSitePhysicalPath { get; set; }

        [DataMember]
        public string LBWorkQueueSendingServerName { get; set; }
        [DataMember]
        public string LBWorkQueueReceivingServerName { get; set; }
        [DataMember]
        public List<string> LBWorkQueueUniqueFolders { get; set; }
        [DataMember]
        public List<string> LBWorkQueueUniqueFiles { get; set; }

    }
}
