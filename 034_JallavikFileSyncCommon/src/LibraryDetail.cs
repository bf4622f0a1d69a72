/*
 * Identifies a library item by content id and language id. It can build the item's sync envelope
 * from a given profile, passing FolderToSync.UploadedFilesOrImages as the folder value.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    [DataContract]
    public class LibraryDetail : ICloneable
    {
        #region Properties (3) 

        [DataMember]
        public long? ContentId { get; set; }

        [DataMember]
        public int? LanguageId { get; set; }

        [DataMember]
        public ContentSyncEnvelope SyncDetail { get; set; }

        #endregion Properties 

        #region Methods (2) 

        // Public Methods (2) 

        public void PopulateSyncParameters(BasicSyncProfile parameters)
        {
            // Follows the same steps as in AssetDetail. A null profile leaves SyncDetail
            // unchanged; otherwise SyncDetail is replaced by an envelope that wraps the profile's
            // Clone result, which is null when that result is not a BasicSyncProfile.
            if (parameters == null)
                return;

            SyncDetail = new ContentSyncEnvelope();
            SyncDetail.SyncProfile = new SyncProfileActions((ISyncProfile)(parameters.Clone(parameters.RequestState) as BasicSyncProfile));
            SyncDetail.AddCriteria(ContentId, LanguageId, null, null, false, null, null, null, FolderToSync.UploadedFilesOrImages, null);
        }

        public object Clone()
        {
            // Shallow copy: the clone and the original share the same SyncDetail envelope.
            return MemberwiseClone();
        }

        #endregion Methods 
    }
}
