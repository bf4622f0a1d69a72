/*
 * Data-contract parameters naming one content item or asset version to sync, serialized through
 * its [DataMember] properties on top of the common sync parameters.
 */
using Jallavik.Cms.Common;
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    [DataContract]
    [Obsolete("Use ContentSyncEnvelope instead.", false)]
    public class SyncContentParameters : SyncCommonParams, ICloneable
    {
        [DataMember]
        public long ContentId { get; set; }
        [DataMember]
        public string FolderPath { get; set; }
        [DataMember]
        public int ContentLanguage { get; set; }
        [DataMember]
        public bool IsAsset { get; set; }
        [DataMember]
        public string AssetID { get; set; }
        [DataMember]
        public string AssetVersion { get; set; }

        /// <summary>
        /// MemberwiseClone gives a shallow copy; the members declared here are value types and
        /// strings, so the clone shares nothing mutable from this class.
        /// </summary>
        public override object Clone()
        {
            return this.MemberwiseClone();
        }

        // FROM ISyncCommonParams
        //
        public SyncCommonParams GetNewBaseInstance()
        {
            // Delegates to the merge helper to build the common base parameter object from this
            // instance.
            return BaseOrChildObjectMergeHelper<SyncContentParameters, SyncCommonParams>.CreateNewBaseObject(this);
        }
    }
}
