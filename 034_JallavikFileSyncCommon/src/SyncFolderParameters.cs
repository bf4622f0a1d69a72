/*
 * Data-contract parameters naming a folder to sync by id and path on top of the common sync
 * parameters, serialized through their [DataMember] properties.
 */
using Jallavik.Cms.Common;
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    [DataContract]
    [Obsolete("Use FolderSyncEnvelope instead.", false)]
    public class SyncFolderParameters : SyncCommonParams
    {
        [DataMember]
        public long FolderId { get; set; }
        [DataMember]
        public string FolderPath { get; set; }

        public SyncFolderParameters()
        {
        }
    }
}
