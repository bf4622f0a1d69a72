using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// A sync profile asked for a preview: the profile and the one folder, or content item, whose
    /// changes are listed (the successor of SyncPreviewParameters).
    /// </summary>
    [Serializable]
    [DataContract]
    public class PreviewSyncParameters : BasicSyncProfile
    {
        [DataMember]
        public long FolderId { get; set; }

        [DataMember]
        public long ContentId { get; set; }

        [DataMember]
        public int ContentLanguage { get; set; }

        [DataMember]
        public bool IsDomain { get; set; }
    }
}
