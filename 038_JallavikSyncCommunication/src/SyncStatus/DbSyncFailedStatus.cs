/*
 * Carries a database sync failure as a numeric code and a message in a data contract, and both
 * properties are its serialized members.
 */
namespace Jallavik.Sync.Communication.SyncStatus
{
    using System.Runtime.Serialization;

    [DataContract]
    public class DbSyncFailedStatus
    {
        /// <summary>
        /// Being uint, the code cannot be negative, and an unset code reads as 0.
        /// </summary>
        private uint failCode;
        private string failedMessage;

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
    }
}
