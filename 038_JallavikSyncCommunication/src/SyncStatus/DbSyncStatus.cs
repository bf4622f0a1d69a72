namespace Jallavik.Sync.Communication.SyncStatus
{
    using System.Runtime.Serialization;

    /// <summary>
    /// Database Synchronization progress status
    /// </summary>
    [DataContract]
    public class DbSyncStatus
    {
        /// <summary>
        /// Both counters are unsigned, so they can never go below zero; a TotalWork of zero means
        /// any progress ratio must guard against division by zero.
        /// </summary>
        private uint completedWork;
        private uint totalWork;

        /// <summary>
        /// Completed work status
        /// </summary>
        [DataMember]
        public uint CompletedWork
        {
            get
            {
                return this.completedWork;
            }

            set
            {
                this.completedWork = value;
            }
        }

        /// <summary>
        /// Total work that pipeline has to do.
        /// </summary>
        [DataMember]
        public uint TotalWork
        {
            get
            {
                return this.totalWork;
            }

            set
            {
                this.totalWork = value;
            }
        }
    }
}
