namespace Jallavik.Cms.CoreService
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;

    /// <summary>
    /// This class is the representation of a specific unit of work in eSync that is to be applied.
    ///
    /// Depending on the type of synchronization, some variables may or may not be of use
    ///
    /// </summary>
    [Serializable]
    [DataContract]
    public class SyncSpecificDetails
    {
        /// <summary>
        /// Sets up empty lists and nested identifiers for locally built instances only.
        /// Deserialization does not call this constructor.
        /// </summary>
        public SyncSpecificDetails()
        {
            this.SyncedPackage = new SyncPackage();
            this.SyncedContents = new List<ContentIdentifier>();
            this.SyncedFolders = new List<FolderIdentifier>();
            this.SyncedTemplateFiles = new TemplateFileIdentifiers();
            this.SyncedMultiSite = new MultiSiteIdentifier();
        }

        /// <summary>
        /// Same tri-state flag as on SyncProfile, where null means the state is not applied.
        /// </summary>
        [DataMember]
        public bool? PropagateStateChanges { get; set; }

        [DataMember]
        public ESyncType? SyncType { get; internal set; }

        [DataMember]
        public SyncPackage SyncedPackage { get; internal set; }

        [DataMember]
        public List<ContentIdentifier> SyncedContents { get; internal set; }

        [DataMember]
        public List<FolderIdentifier> SyncedFolders { get; internal set; }

        [DataMember]
        public TemplateFileIdentifiers SyncedTemplateFiles { get; internal set; }

        [DataMember]
        public MultiSiteIdentifier SyncedMultiSite { get; internal set; }
    }
}
