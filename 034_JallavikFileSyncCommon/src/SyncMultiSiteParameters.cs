/*
 * Data-contract parameters for syncing a multi-site folder, carrying its id and path along with
 * arrays of common folder ids and paths. The copy constructor gives the copy its own arrays, so
 * editing them does not touch the source.
 */
using Jallavik.Cms.Common;
using System.Runtime.Serialization;
using System;
namespace Jallavik.FileSync.Common
{
    [DataContract]
    [Obsolete("Use MultiSiteSyncParameters instead.", false)]
    public class SyncMultiSiteParameters : SyncParameters
    {
        [DataMember]
        public long MultiSiteId { get; set; }
        [DataMember]
        public string MultiSiteFolderPath { get; set; }
        [DataMember]
        public long[] CommonFolderIds { get; set; }
        [DataMember]
        public string[] CommonFolderPaths { get; set; }

        /// <summary>
        /// Defaults are id 0, an empty path and null arrays, unlike the empty arrays the copy
        /// constructor can produce.
        /// </summary>
        public SyncMultiSiteParameters()
        {
            MultiSiteId = 0;
            MultiSiteFolderPath = "";
            CommonFolderIds = null;
            CommonFolderPaths = null;
        }

        /// <summary>
        /// When the source has a path, each non-null array is copied element by element into a new
        /// array and null arrays stay null. When its path is null, both source and copy get an
        /// empty path and empty arrays, so the source changes too: a source with a null path and
        /// ids {3, 4} ends with ids {} on both objects.
        /// </summary>
        public SyncMultiSiteParameters(SyncMultiSiteParameters syncParams)
            : base(syncParams)
        {
            MultiSiteId = syncParams.MultiSiteId;
            if ((syncParams.MultiSiteFolderPath != null))
            {
                MultiSiteFolderPath = syncParams.MultiSiteFolderPath;

                if ((syncParams.CommonFolderIds != null))
                {
                    CommonFolderIds = new long[syncParams.CommonFolderIds.Length];
                    for (int i = 0; (i < syncParams.CommonFolderIds.Length); i++)
                    {
                        CommonFolderIds[i] = syncParams.CommonFolderIds[i];
                    }
                }
                if (syncParams.CommonFolderPaths != null)
                {
                    CommonFolderPaths = new string[syncParams.CommonFolderPaths.Length];
                    for (int i = 0; (i < syncParams.CommonFolderPaths.Length); i++)
                    {
                        CommonFolderPaths[i] = syncParams.CommonFolderPaths[i];
                    }
                }
            }
            else
            {
                MultiSiteFolderPath = "";
                syncParams.MultiSiteFolderPath = "";
                CommonFolderPaths = new string[0];
                CommonFolderIds = new long[0];
                syncParams.CommonFolderPaths = new string[0];
                syncParams.CommonFolderIds = new long[0];
            }
        }

        // FROM ISyncCommonParams
        //
        public override SyncCommonParams GetNewBaseInstance()
        {
            return BaseOrChildObjectMergeHelper<SyncMultiSiteParameters, SyncCommonParams>.CreateNewBaseObject(this);
        }
    }
}
