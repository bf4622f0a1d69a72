namespace Jallavik.FileSync.Common
{
    using System.Runtime.Serialization;

    #region Load Balance Container Classes...............

    /// <summary>
    /// Container which helps the work logic of the watcher thread to determine whether it's ok to work
    /// with the work queue.
    /// </summary>
    [System.Serializable]
    [DataContract]
    public class LoadBalancerWorkPauseFlags
    {
        /// <summary>
        /// These names match the bool properties below one for one, except
        /// WaitingForKnowledgeFileUnlock, which has no matching property. Renaming a property
        /// without renaming its constant breaks that match.
        /// </summary>
        public  class Flags
        {
            /// <summary>
            /// This variable is for when file watcher thread is currently sending files to remote servers
            /// 
            /// It will block work load while this variable is set so we don't over do the IO
            /// </summary>
            public const string CurrentlySyncingWithServer = "CurrentlySyncingWithServer";
            public const string CurrentlySyncingForClient = "CurrentlySyncingForClient";
            public const string SyncOrchestratorSyncInProgress = "SyncOrchestratorSyncInProgress";
            public const string TooSoonSinceLastSync = "TooSoonSinceLastSync";
            public const string LoadBalancingStopped = "LoadBalancingStopped";
            public const string SyncsCurrentlyRunning = "SyncsCurrentlyRunning";
            public const string CurrentlySettingLoadBalancingOnOrOff = "CurrentlySettingLoadBalancingOnOrOff";
            /// <summary>
            /// No property in this class carries this name.
            /// </summary>
            public const string WaitingForKnowledgeFileUnlock = "WaitingForKnowledgeFileUnlock";
        }
        [DataMember]
        public bool CurrentlySyncingWithServer { get; set; }

        [DataMember]
        public bool CurrentlySyncingForClient { get; set; }

        [DataMember]
        public bool SyncOrchestratorSyncInProgress { get; set; }
        [DataMember]
        public bool TooSoonSinceLastSync { get; set; }
        [DataMember]
        public bool LoadBalancingStopped { get; set; }
        [DataMember]
        public bool SyncsCurrentlyRunning { get; set; }
        [DataMember]
        public bool CurrentlySettingLoadBalancingOnOrOff { get; set; }

    }
    #endregion
}
