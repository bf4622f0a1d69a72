/*
 * Describes one file as it is synchronized: its FileDataInfo plus two Microsoft.Synchronization
 * enums, the change kind and the change status. All three properties are data members, so a client
 * of the serialized service sees them under their property names. The fields are plain backing
 * storage with no checks, so any value assigned is reported as is.
 */
namespace Jallavik.Sync.Communication.SyncStatus
{
    using System.Runtime.Serialization;
    using Microsoft.Synchronization;
    using Jallavik.FileSync.Common.FileEvents;

    /// <summary>
    /// File synchronization progress status
    /// </summary>
    [DataContract]
    public class FileSyncStatus
    {
        private FileDataInfo fileInfo;
        /// <summary>
        /// The field is named changeInfo but is exposed as ChangeType, and that is the name used on
        /// the wire.
        /// </summary>
        private ChangeKind changeInfo;

        private ChangeStatus changeStatus;

        /// <summary>
        /// File Information of file currently getting synchronized
        /// </summary>
        [DataMember]
        public FileDataInfo FileInfo
        {
            get
            {
                return this.fileInfo;
            }

            set
            {
                this.fileInfo = value;
            }
        }

        /// <summary>
        /// Change status in currently synchronized file.
        /// </summary>
        [DataMember]
        public ChangeKind ChangeType
        {
            get
            {
                return this.changeInfo;
            }

            set
            {
                this.changeInfo = value;
            }
        }

        /// <summary>
        /// The property shares its type's name, ChangeStatus, so the serialized member is also
        /// called ChangeStatus.
        /// </summary>
        [DataMember]
        public ChangeStatus ChangeStatus
        {
            get
            {
                return this.changeStatus;
            }

            set
            {
                this.changeStatus = value;
            }
        }
    }
}
