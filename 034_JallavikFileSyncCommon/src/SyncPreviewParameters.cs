/*
 * Data-contract parameters for a preview sync, naming a folder, a content item and its language
 * and flagging whether the target is a domain, on top of the common sync parameters.
 */
using Jallavik.Cms.Common;
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    [DataContract]
    [Obsolete("Use PreviewSyncParameters instead.", false)]
    public class SyncPreviewParameters : SyncCommonParams
    {
        [DataMember]
        public long FolderId { get; set; }
        [DataMember]
        public long ContentId { get; set; }
        [DataMember]
        public int ContentLanguage { get; set; }
        [DataMember]
        public bool IsDomain { get; set; }

        public SyncPreviewParameters()
        {
        }
    }
}
