/*
 * Serializable pair of a path and the source it came from, convertible to a CoreService
 * synced-folder record.
 */
namespace Jallavik.FileSync.Common
{
    using System.Runtime.Serialization;

    [System.Serializable]
    [DataContract]
    public class SyncingFolderPath
    {
        public SyncingFolderPath()
        {
        }
        public SyncingFolderPath(SyncedPathSource type, string path)
        {
            this.PathSource = type;
            this.Path = path;
        }

        [DataMember]
        public SyncedPathSource PathSource { get; set; } 
        [DataMember]
        public string Path { get; set; }

        /// <summary>
        /// The source is cast by its numeric value, so both enums must keep matching numbers for
        /// each member.
        /// </summary>
        public Cms.CoreService.LoadBalancerSyncedFolder ToSyncedFolderInstance()
        {
            return new Cms.CoreService.LoadBalancerSyncedFolder()
            {
                FolderSource = (Jallavik.Cms.CoreService.SyncedFolderSource)this.PathSource,
                FullName = this.Path
            };
        }
    }
}
