/*
 * Records a failed file sync as a code, a message and the FileDataInfo of the affected file, in a
 * data contract whose three properties are the serialized members.
 */
namespace Jallavik.Sync.Communication.SyncStatus
{
    using System.Runtime.Serialization;
    using Jallavik.FileSync.Common.FileEvents;

    [DataContract]
    public class FileSyncFailedStatus
    {
        /// <summary>
        /// Until they are set, the code is 0 and the message and file info are null.
        /// </summary>
        private uint failCode;
        private string failedMessage;
        private FileDataInfo fileInfo;

        [DataMember]
        public uint FailCode
        {
            get
            {
                return this.failCode;
            }

            set
            {
                this.failCode = value;
            }
        }

        [DataMember]
        public string FailedMessage
        {
            get
            {
                return this.failedMessage;
            }

            set
            {
                this.failedMessage = value;
            }
        }

        /// <summary>
        /// The serialized name comes from the property, FileFailedInfo, and not from the field
        /// fileInfo, so renaming the property changes the contract.
        /// </summary>
        [DataMember]
        public FileDataInfo FileFailedInfo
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
    }
}
