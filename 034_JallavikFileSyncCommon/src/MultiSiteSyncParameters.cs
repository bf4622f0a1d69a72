using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// A multi-site sync: the profile of the sync, the multi-site folder and the folders the two
    /// sites have in common (the successor of SyncMultiSiteParameters).
    /// </summary>
    [Serializable]
    [DataContract]
    public class MultiSiteSyncParameters : SyncProfileActions
    {
        [DataMember]
        public long MultiSiteId { get; set; }

        [DataMember]
        public string MultiSiteFolderPath { get; set; }

        [DataMember]
        public long[] CommonFolderIds { get; set; }

        [DataMember]
        public string[] CommonFolderPaths { get; set; }
    }
}
