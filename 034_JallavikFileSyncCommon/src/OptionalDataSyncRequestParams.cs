/*
 * Request parameters for a data sync, plus two small transport types.
 * OptionalDataSyncRequestParams holds id and language lists that start non-null, nullable and
 * default scalars, and web URIs. EntitySyncStatusIds pairs a local and a remote status id.
 * Packages holds only two nested enums.
 */
namespace Jallavik.FileSync.Common
{
    using System.Collections.Generic;
    using System.Runtime.Serialization;

    [System.Serializable]
    [DataContract]
    public class OptionalDataSyncRequestParams
    {
        /// <summary>
        /// Backs ForceInitialSync; defaults to false.
        /// </summary>
        private bool _forceInitialize;

        private long _profileId;
        private long _userId;
        /// <summary>
        /// The id lists start empty rather than null, so callers can Add without checking. The
        /// setters accept null, though, and store it as given.
        /// </summary>
        private List<string> _userIds = new List<string>();
        private List<string> _groupIds = new List<string>();
        private List<string> _packageIds = new List<string>();
        private List<string> _folderIds = new List<string>();
        private List<string> _contentIds = new List<string>();
        /// <summary>
        /// Unlike the id lists, this starts with one default entry, so a caller that adds a
        /// language ends up with two entries unless it replaces the list.
        /// </summary>
        private List<string> _contentLanguages = new List<string> { "1033" };
        private List<string> _taxonomyIds = new List<string>();
        /// <summary>
        /// Starts with the same single default entry as _contentLanguages.
        /// </summary>
        private List<string> _taxonomyLanguages = new List<string> { "1033" };
        private List<string> _menuIds = new List<string>();
        private List<string> _collectionIds = new List<string>();

        /// <summary>
        /// Null means the caller did not decide, which differs from an explicit false.
        /// </summary>
        private bool? _isInitialSync = null;
        /// <summary>
        /// Both URIs default to an empty string rather than null.
        /// </summary>
        private string _localWebUri = "";
        private string _remoteWebUri = "";

        /// <summary>
        /// DataContractSerializer builds instances without running field initializers, so after
        /// deserialization a list missing from the payload is null, not the default.
        /// </summary>
        [DataMember]
        public List<string> CollectionIds
        {
            get { return _collectionIds; }
            set { _collectionIds = value; }
        }

        [DataMember]
        public List<string> MenuIds
        {
            get { return _menuIds; }
            set { _menuIds = value; }
        }

        [DataMember]
        public List<string> GroupIds
        {
            get { return _groupIds; }
            set { _groupIds = value; }
        }

        [DataMember]
        public List<string> UserIds
        {
            get { return _userIds; }
            set { _userIds = value; }
        }

        [DataMember]
        public List<string> PackageIds
        {
            get { return _packageIds; }
            set { _packageIds = value; }
        }

        [DataMember]
        public List<string> FolderIds
        {
            get { return _folderIds; }
            set { _folderIds = value; }
        }

        [DataMember]
        public List<string> ContentIds
        {
            get { return _contentIds; }
            set { _contentIds = value; }
        }

        [DataMember]
        public List<string> ContentLanguages
        {
            get { return _contentLanguages; }
            set { _contentLanguages = value; }
        }

        [DataMember]
        public List<string> TaxonomyIds
        {
            get { return _taxonomyIds; }
            set { _taxonomyIds = value; }
        }

        [DataMember]
        public List<string> TaxonomyLanguages
        {
            get { return _taxonomyLanguages; }
            set { _taxonomyLanguages = value; }
        }

        /// <summary>
        /// Forced to redo default content languages due to schema change.  
        /// </summary>
        [DataMember]
        public bool ForceInitialSync
        {
            // The property name differs from its backing field, _forceInitialize; both refer to
            // the same flag.
            get { return _forceInitialize; }
            set { _forceInitialize = value; }
        }

        [DataMember]
        public bool? IsInitialSync
        {
            // Any of three states round-trips: null, true or false.
            get { return _isInitialSync; }
            set { _isInitialSync = value; }
        }

        [DataMember]
        public string LocalWebUri
        {
            get { return _localWebUri; }
            set { _localWebUri = value; }
        }

        [DataMember]
        public string RemoteWebUri
        {
            get { return _remoteWebUri; }
            set { _remoteWebUri = value; }
        }

        [DataMember]
        public long ProfileId
        {
            // _profileId and _userId default to 0 when they are not set.
            get { return _profileId; }
            set { _profileId = value; }
        }

        [DataMember]
        public long UserId
        {
            get { return _userId; }
            set { _userId = value; }
        }

        /// <summary>
        /// User specified time zone which converted current UTC time to and sent over to source server 
        /// so that when sent back to this client, the UTC was converted into this time zone 
        /// 
        /// This is done so that customer doesn't have to mess with user commerce stuff, just time zone
        /// for those fields has to be set
        /// </summary>
        [DataMember]
        public string UserTimeZone { get; set; }

    }

    /// <summary>
    /// Pairs a local and a remote sync status id; either can be null when that side has no status
    /// yet.
    /// </summary>
    [System.Serializable]
    [DataContract]
    public class EntitySyncStatusIds
    {
        [DataMember]
        public System.Guid? LocalEntitySyncStatusId { get; set; }

        [DataMember]
        public System.Guid? RemoteEntitySyncStatusId { get; set; }
    }


    /// <summary>
    /// Transport method to send package/stub objects within
    /// </summary>
    [System.Serializable]
    [DataContract]
    public class Packages
    {
        public Packages(){}

        /// <summary>
        /// Values are numbered implicitly from 0 (None) to 4 (OutgoingSync).
        /// </summary>
        public enum EntityType
        {
            None,
            Content,
            Folder,
            UserGeneratedContent,
            /// <summary>The package's own outgoing sync.</summary>
            OutgoingSync,
        }

        public enum EntitySyncStatusCode
        {
            None,
            SyncInProgress,
            SyncCompleted,
            /// <summary>
            /// The aliases share numeric values: RunInProgress, InProgress and SyncInProgress are
            /// all 1, and RunCompleted, Success and SyncCompleted are all 2. Parsing any alias
            /// gives the same value, and ToString may print any name that shares it.
            /// </summary>
            RunInProgress = SyncInProgress,
            RunCompleted = SyncCompleted,
            InProgress = SyncInProgress,
            Success = SyncCompleted,
        }
    }
}
