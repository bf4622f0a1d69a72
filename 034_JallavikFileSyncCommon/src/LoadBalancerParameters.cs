namespace Jallavik.FileSync.Common
{
    using System.Collections.Generic;
    using System.Runtime.Serialization;

    /// <summary>
    /// LoadBalancerParameters trigger starting and stopping of the LoadBalancer routines.
    /// </summary>
    [System.Serializable]
    [DataContract]
    public class LoadBalancerParameters
    {
        /// <summary>
        /// Only TargetFolderPaths is created here; CommonFolderIds and CommonFolderPaths stay null
        /// until set.
        /// </summary>
        public LoadBalancerParameters()
        {
            TargetFolderPaths = new List<string>();

        }
        
        private SyncProfileActions _profile;

        /// <summary>
        /// Instance which contains the profile information used to ESync call for folders passed
        /// in on TargetFolderPaths
        /// </summary>
        [DataMember]
        public SyncProfileActions Profile
        {
            get { return _profile; }
            set { _profile = value; }
        }

        /// <summary>
        /// Going to reindex all of the same type
        /// </summary>
        [DataMember]
        public System.Nullable<bool> AllDocsReIndex { get; set; }

        /// <summary>
        /// Not nullable, so a caller that leaves it out sends 0.
        /// </summary>
        [DataMember]
        public long MultiSiteId { get; set; }

        // ESync Related 
        // ----------------------------------------------------------------------------------------------------------------------
        
        /// <summary>
        /// ESync Folder paths (Relative to site full root) which requests loadbalancer sync operation.
        /// 
        /// Sync operation could be (Reindex, SyncAll, SyncOne, etc) and Profile points to a profile which has the
        /// information to sync those required folder paths
        /// </summary>
        [DataMember]
        public List<string> TargetFolderPaths { get; set; }

        /// <summary>
        /// Contains list of folder IDs for the specified folder paths
        /// </summary>
        [DataMember]
        public List<long> CommonFolderIds { get; set; }

        /// <summary>
        /// Implemented as a hack to get CMSDB info for the CommonFolderIds in order to query  
        /// permissions < In order to get them for the selected sites
        /// </summary>
        [DataMember]
        public List<string> CommonFolderPaths { get; set; }


        /// <summary>
        /// Contains a flag to tell the ESync to reindex all
        /// </summary>
        [DataMember]
        public bool ReIndexAll { get; set; }

        /// <summary>
        /// Contains sync type (Reindex, SyncOne, SyncAll, etc)
        /// </summary>
        [DataMember]
        public SyncType SyncType { get; set; }

        // FileWatcher load balancer related
        // ----------------------------------------------------------------------------------------------------------------------

        /// <summary>
        /// Helps distinguish between the call came from another FileWatcher thread
        /// over WCF thanthis FileWatcher thread actually detected change file itself
        /// 
        /// If it's from another FileWatcher thread the payload will then have
        /// a list of items which we need to sync instead of us monitoring the file system
        /// ourselves since the other FileWatcher thread already have detected the change 
        /// on the files that we're needing to concern ourselves with. 
        /// 
        /// All of the info is to be transported over in addition to this LoadBalancerParameters
        /// class instance (a remote file downloaded from another server instance and saved to this server instance
        /// to provide equivalent of the "sync job" on the robocopy type per file folks.
        /// </summary>
        [DataMember]
        public bool IsLoadBalancedCall { get; set; }

        /// <summary>
        /// Contains remote client address in cases when IsLoadBalanced is true
        /// </summary>
        [DataMember]
        public string RemoteAddress { get; set; }

        /// <summary>
        /// Set to indicate the call was
        /// done locally (such as via button click) so that if no known address found,
        /// fallback to no auth on the call
        /// </summary>
        [DataMember]
        public bool IsLocalCall { get; set; }

        /// <summary>
        /// Sync direction mainly used to transport which relationship table to put this instance info into
        /// </summary>
        [DataMember]
        public SyncDirection SyncDirection { get; set; }
    }
}
