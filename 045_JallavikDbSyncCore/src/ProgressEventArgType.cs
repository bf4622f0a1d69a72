/*
 * Numbers the kinds of sync progress events, with 0 meaning unknown. The shorter names are aliases
 * of the values 1 to 5, so ToString on such a value may print either name.
 */
namespace Jallavik.DbSync.Core
{

    public enum ProgressEventArgType
    {
        Unknown = 0,
        DbChangesAppliedEventArgs = 1,
        DbChangesSelectedEventArgs = 2,
        SyncOrchestratorStateChangedEventArgs = 3,
        DbBatchAppliedEventArgs = 4,
        DbBatchSpooledEventArgs = 5,

        // The names 033 (Jallavik.DbSync.Framework) gives the same events.
        ChangesApplied = DbChangesAppliedEventArgs,
        ChangesSelected = DbChangesSelectedEventArgs,
        OrchestratorStateChanged = SyncOrchestratorStateChangedEventArgs,
        BatchApplied = DbBatchAppliedEventArgs,
        BatchSpooled = DbBatchSpooledEventArgs
    }
}
