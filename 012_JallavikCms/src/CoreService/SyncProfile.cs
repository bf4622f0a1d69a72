namespace Jallavik.Cms.CoreService
{
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// This class is the representation of a unit of work in eSync.
    /// Depending on the type of synchronization, some variables may or may not be of use.
    /// </summary>
    [Serializable]
    [DataContract]
    public class SyncProfile
    {
        /// <summary>
        /// Builds every nested section so members can be reached without null checks on locally
        /// built profiles. A deserialized profile bypasses this constructor.
        /// </summary>
        public SyncProfile()
        {
            this.Ids = new Identifiers();
            this.LocalSiteConfig = new SiteConfiguration();
            this.RemoteSiteConfig = new SiteConfiguration();
            this.FileSyncConfig = new FileSyncConfiguration();
            this.DatabaseSyncConfig = new DatabaseSyncConfiguration();
            this.RequestInfo = new RequestDetails();
            this.CloudConfig = new CloudConfiguration();
            this.SyncConfig = new SyncConfiguration();
            this.DatabaseStatistics = new DatabaseSyncStatistics();
        }

        // if it is null then we are not to apply the state
        [DataMember]
        public bool? PropagateStateChanges { get; set; }

        /// <summary>
        /// The setter is internal, so callers fill in the existing Identifiers object rather than
        /// replacing it.
        /// </summary>
        [DataMember]
        public Identifiers Ids { get; internal set; }

        [DataMember]
        public RequestDetails RequestInfo { get; internal set; }

        [DataMember]
        public SiteConfiguration LocalSiteConfig { get; internal set; }

        [DataMember]
        public SiteConfiguration RemoteSiteConfig { get; internal set; }

        [DataMember]
        public SyncConfiguration SyncConfig { get; internal set; }

        [DataMember]
        public FileSyncConfiguration FileSyncConfig { get; internal set; }

        [DataMember]
        public DatabaseSyncConfiguration DatabaseSyncConfig { get; internal set; }

        [DataMember]
        public CloudConfiguration CloudConfig { get; internal set; }

        [DataMember]
        public DatabaseSyncStatistics DatabaseStatistics { get; internal set; }
    }
}
