namespace Jallavik.Cms.CoreService
{
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// Only CurrentState and PreviousState are data members. The other four properties are not sent
    /// over a data contract and arrive as null.
    /// </summary>
    [Serializable]
    [DataContract]
    public class FileSyncProgress
    {
        public long? CompletedWork { get; internal set; }

        public FileSyncProvider? ReportingProvider { get; internal set; }

        public FileSyncSessionProgress? Stage { get; internal set; }

        public long? TotalWork { get; internal set; }

        /// <summary>
        /// Gets the current state.
        /// Current state of the synchronization processing.
        /// </summary>
        [DataMember]
        public SyncState? CurrentState { get; internal set; }

        /// <summary>
        /// Gets the previous state.
        /// Last state before the current state.
        /// </summary>
        [DataMember]
        public SyncState? PreviousState { get; internal set; }
    }
}
