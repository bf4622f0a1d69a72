/*
 * Forwards live progress from database and file sync runs to each loaded strategy. Database
 * progress is converted to the strategy-facing types for every strategy call. File progress
 * arrives from two parallel Microsoft.Synchronization type families, classic and Extended. Each
 * entry point flattens its event args into nullable numbers, so one shared private method can
 * build a FileSyncProgress for every strategy. A failing strategy is recorded on the sync profile,
 * and the others still run.
 */
using System;
using System.Linq;

using Jallavik.Cms.Extensibility;
using Jallavik.Cms.DataIO.LicenseManager;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Framework;
using Jallavik.Cms.Common;
using Jallavik.Cms.CoreService;
using Jallavik.DbSync.Core;

namespace Jallavik.Sync.Communication
{
    internal partial class ESyncNotificationStrategyLocalHandler
    {
        /// <summary>
        /// The conversions run inside the loop, once per strategy. Errors are stored against the
        /// profile reached through args.SyncRequest and logged under the dbsync category.
        /// </summary>
        internal static void OnLocalDatabaseSyncProgress(DataSyncProgressEventArgs args)
        {
            foreach (ESyncNotificationStrategy strategy in StrategyList)
            {
                try
                {
                    strategy.OnLocalDatabaseSyncProgress(args.ToDatabaseSyncProgressInstance(), args.SyncRequest.SyncProfile.ToSyncProfileInstance());
                }
                catch (Exception ex)
                {
                    SyncStatusInfoList.SaveSyncInformation(args.SyncRequest.SyncProfile, SyncStatusCode.MessengerGenericError, args.SyncRequest.SyncProfile.RequestState.StatusInfo, StatusType.Error,
                                string.Format("Error executing strategy '{0}' locally.", strategy.GetType().FullName), ex.Message);
                    ConsoleWriter.WriteLine(WriterCategories.Join("dbsync", "error"),
                        string.Format("Error executing strategy '{0}'.", strategy.GetType().FullName));
                    ConsoleWriter.WriteLine(ex);
                }
            }
        }


        /// <summary>
        /// Either argument may be null. The fields that argument would fill then stay null and
        /// reach strategies as missing values.
        /// </summary>
        internal static void OnLocalClassicFileSyncProgress(Microsoft.Synchronization.SyncStagedProgressEventArgs progressArgs, Microsoft.Synchronization.SyncOrchestratorStateChangedEventArgs stateArgs, ISyncProfileActions profileActions)
        {
            long? completedWork = null;
            int? reportingProvider = null,
                    stage = null;
            long? totalWork = null;
            int? oldState = null,
                    newState = null;

            if (progressArgs != null)
            {
                // Enums are cast to int here and cast back to the strategy-facing enums later. The
                // mapping is therefore by numeric value, and the two enum sets must keep matching
                // values.
                completedWork = (long)progressArgs.CompletedWork;

                reportingProvider = (int)progressArgs.ReportingProvider;

                stage = (int)progressArgs.Stage;
                totalWork = (long)progressArgs.TotalWork;
            }

            if (stateArgs != null)
            {
                oldState = (int)stateArgs.OldState;
                newState = (int)stateArgs.NewState;
            }

            OnLocalFileSyncProgress(completedWork, reportingProvider, stage, totalWork, oldState, newState, profileActions);
        }

        /// <summary>
        /// Same flattening as the classic handler, applied to the Extended library's types, so both
        /// modes share one notification path.
        /// </summary>
        internal static void OnLocalHashModeFileSyncProgress(Microsoft.Synchronization.Extended.SyncStagedProgressEventArgs progressArgs, Microsoft.Synchronization.Extended.SyncOrchestratorStateChangedEventArgs stateArgs, ISyncProfileActions profileActions)
        {
            long? completedWork = null;
            int? reportingProvider = null,
                    stage = null;
            long? totalWork = null;
            int? oldState = null,
                    newState = null;

            if (progressArgs != null)
            {
                completedWork = (long)progressArgs.CompletedWork;

                reportingProvider = (int)progressArgs.ReportingProvider;

                stage = (int)progressArgs.Stage;
                totalWork = (long)progressArgs.TotalWork;
            }

            if (stateArgs != null)
            {
                oldState = (int)stateArgs.OldState;
                newState = (int)stateArgs.NewState;
            }

            OnLocalFileSyncProgress(completedWork, reportingProvider, stage, totalWork, oldState, newState, profileActions);
        }

        /// <summary>
        /// Builds a new FileSyncProgress for each strategy, so a strategy that changes its instance
        /// cannot affect what the next one sees.
        /// </summary>
        private static void OnLocalFileSyncProgress(long? completedWork, int? reportingProvider, int? stage, long? totalWork, int? oldState, int? newState, ISyncProfileActions profileActions)
        {
            foreach (ESyncNotificationStrategy strategy in StrategyList)
            {
                try
                {
                    // Each int is cast back only when present. For example, a stage of 2 becomes
                    // (FileSyncSessionProgress)2, while a null stage stays null.
                    FileSyncProgress progress = new FileSyncProgress()
                    {
                        CompletedWork = completedWork,
                        ReportingProvider = reportingProvider.HasValue ? (FileSyncProvider?)reportingProvider.Value : null,
                        Stage = stage.HasValue ? (FileSyncSessionProgress?)stage.Value : null,
                        TotalWork = totalWork,
                        PreviousState = oldState.HasValue ? (SyncState?)oldState.Value : null,
                        CurrentState = newState.HasValue ? (SyncState?)newState : null
                    };

                    strategy.OnLocalFileSyncProgress(progress, profileActions.ToSyncProfileInstance());
                }
                catch (Exception ex)
                {
                    // Failures are saved on profileActions, whose RequestState supplies the status
                    // info. The loop then continues with the next strategy.
                    SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.MessengerGenericError, profileActions.RequestState.StatusInfo, StatusType.Error,
                                string.Format("Error executing strategy '{0}' locally.", strategy.GetType().FullName), ex.Message);
                    ConsoleWriter.WriteLine(WriterCategories.Join("filesync", "error"),
                        string.Format("Error executing strategy '{0}'.", strategy.GetType().FullName));
                    ConsoleWriter.WriteLine(ex);
                }
            }
        }
    }
}
