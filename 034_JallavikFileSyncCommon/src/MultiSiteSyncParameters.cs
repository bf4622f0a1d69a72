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

        /// <summary>The multi-site folder and the shared folders, as the sync strategies see them.</summary>
        public Jallavik.Cms.CoreService.MultiSiteIdentifier CreateMultiSiteIdentifier()
        {
            var identifier = new Jallavik.Cms.CoreService.MultiSiteIdentifier();
            identifier.MultiSiteId = this.MultiSiteId;
            identifier.MultiSiteFolderPath = this.MultiSiteFolderPath;
            identifier.CommonFolderIds = new System.Collections.Generic.List<long>(this.CommonFolderIds ?? new long[0]);
            identifier.CommonFolderPaths = new System.Collections.Generic.List<string>(this.CommonFolderPaths ?? new string[0]);
            return identifier;
        }

        /// <summary>
        /// Takes back the multi-site folder and shared folders the sync strategies left in the
        /// details; an explicit false in PropagateStateChanges keeps them as they are.
        /// </summary>
        public void UpdateState(Jallavik.Cms.CoreService.SyncSpecificDetails details)
        {
            if (details == null || details.PropagateStateChanges == false || details.SyncedMultiSite == null)
            {
                return;
            }

            this.MultiSiteId = details.SyncedMultiSite.MultiSiteId ?? 0;
            this.MultiSiteFolderPath = details.SyncedMultiSite.MultiSiteFolderPath;
            this.CommonFolderIds = details.SyncedMultiSite.CommonFolderIds == null ? null : details.SyncedMultiSite.CommonFolderIds.ToArray();
            this.CommonFolderPaths = details.SyncedMultiSite.CommonFolderPaths == null ? null : details.SyncedMultiSite.CommonFolderPaths.ToArray();
        }

        /// <summary>A copy of the profile's actions alone, without the multi-site folders.</summary>
        public SyncProfileActions GetSyncProfileActionsCopy()
        {
            return BaseOrChildObjectMergeHelper<MultiSiteSyncParameters, SyncProfileActions>.CreateNewBaseObject(this);
        }
    }
}
