/*
 * Holds the identity of an asset that a link points to, and can build a ContentSyncEnvelope
 * describing how to sync that asset from a given profile.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    [DataContract]
    public class AssetDetail : ICloneable
    {
        #region Properties (6) 

        [DataMember]
        public string AssetId { get; set; }

        [DataMember]
        public string AssetVersion { get; set; }
        
        [DataMember]
        public long? ContentId { get; set; }

        [DataMember]
        public int? LanguageId { get; set; }

        [DataMember]
        public string FolderPath { get; set; }

        [DataMember]
        public ContentSyncEnvelope SyncDetail { get; set; }

        #endregion Properties 

        #region Methods (2) 

        // Public Methods (2) 

        public void PopulateSyncParameters(BasicSyncProfile parameters)
        {
            // A null profile leaves SyncDetail as it was; otherwise SyncDetail is replaced on
            // every call. The profile goes through Clone with its own RequestState. If Clone
            // returns something other than a BasicSyncProfile, the "as" yields null and a null
            // profile is wrapped.
            if (parameters == null)
                return;

            SyncDetail = new ContentSyncEnvelope();
            SyncDetail.SyncProfile = new SyncProfileActions((ISyncProfile) (parameters.Clone(parameters.RequestState)
                                                            as
                                                            BasicSyncProfile));
            // Passes the content id, language, folder path, true, asset id and version, with null
            // for every remaining argument.
            SyncDetail.AddCriteria(ContentId, LanguageId, null, FolderPath, true, AssetId, AssetVersion, null, null, null);
        }

        public object Clone()
        {
            // Shallow copy: the clone and the original share the same SyncDetail envelope.
            return MemberwiseClone();
        }

        #endregion Methods 
    }
}
