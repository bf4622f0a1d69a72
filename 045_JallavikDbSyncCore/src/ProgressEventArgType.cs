namespace Jallavik.DbSync.Core
{

    public enum ProgressEventArgType
    {
        /// <summary>
        /// Unknown is 0, so an unset value maps to it.
        /// </summary>
        Unknown = 0,
        DbChangesAppliedEventArgs = 1,
        DbChangesSelectedEventArgs = 2,
        SyncOrchestratorStateChangedEventArgs = 3,
        DbBatchAppliedEventArgs = 4,
        DbBatchSpooledEventArgs = 5
    }
}
