namespace Jallavik.Cms.CoreService
{
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// Progress snapshot for a database sync, exposed through data contract members with internal
    /// setters.
    /// </summary>
    [Serializable]
    [DataContract]
    public class DatabaseSyncProgress
    {
        /// <summary>
        /// Starts every nested state non-null for locally built instances. Deserialized instances
        /// skip this constructor, so callers should still allow for null nested states.
        /// </summary>
        public DatabaseSyncProgress()
        {
            this.DatabaseChangesSelectedState = new DatabaseChangesState();
            this.DatabaseChangesAppliedState = new DatabaseChangesState();
            this.BatchAppliedState = new DatabaseBatchAppliedState();
            this.BatchSpooledState = new DatabaseBatchSpooledState();
        }

        /// <summary>
        /// Long.
        /// Gets the total work associated with processing.
        /// </summary>
        [DataMember]
        public long? TotalWork { get; internal set; }

        /// <summary>
        /// Long.
        /// Gets the work that has been completed.
        /// </summary>
        [DataMember]
        public long? CompletedWork { get; internal set; }

        /// <summary>
        /// String
        /// Gets the log.
        /// </summary>
        [DataMember]
        public string Log { get; internal set; }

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

        /// <summary>
        /// Counts for the changes picked up for sync, kept apart from DatabaseChangesAppliedState
        /// so the two phases can be compared.
        /// </summary>
        [DataMember]
        public DatabaseChangesState DatabaseChangesSelectedState { get; internal set; }

        [DataMember]
        public DatabaseChangesState DatabaseChangesAppliedState { get; internal set; }

        [DataMember]
        public DatabaseBatchAppliedState BatchAppliedState { get; internal set; }

        [DataMember]
        public DatabaseBatchSpooledState BatchSpooledState { get; internal set; }
    }
}
