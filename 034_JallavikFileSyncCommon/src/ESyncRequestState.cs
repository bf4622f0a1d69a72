using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// The state of one sync request as it runs: its id, the status messages it collects, the
    /// server information of its relationship, the preview changes and the file retry count.
    /// </summary>
    [Serializable]
    [DataContract]
    public class ESyncRequestState
    {
        public ESyncRequestState()
        {
            this.StatusInfo = new SyncStatusInfoList();
            this.ServerInfo = new SyncServerInfoList();
            this.PreviewState = new SyncPreviewState();
        }

        [DataMember]
        public Guid? RequestId { get; set; }

        [DataMember]
        public SyncStatusInfoList StatusInfo { get; set; }

        [DataMember]
        public SyncServerInfoList ServerInfo { get; set; }

        [DataMember]
        public SyncPreviewState PreviewState { get; set; }

        [DataMember]
        public int SkippedFileCurrentRetries { get; set; }
    }
}
