/*
 * Turns a pair of folder kind and sync phase into one trace line and one stored status record, so
 * each stage of a sync run is recorded both in the debug output and in the profile's status list.
 * A single static method looks the pair up in two nested switches. The outer switch picks the
 * SyncStatusCode family for the folder kind, and the inner switch picks the Started, Ended or
 * Errored member of that family. For each matched pair it writes to DebugWriter first and then
 * calls SyncStatusInfoList.SaveSyncInformation with the profile's current RequestState.StatusInfo.
 * Any exception is counted on the service performance counters and passed on.
 */
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// Declares no fields, so each call works only on its arguments and the static helpers it
    /// calls.
    /// </summary>
    public static class SyncCommLogger
    {
        /// <summary>
        /// Every matched branch reads profile.RequestState.StatusInfo, so profile must be non-null
        /// and have a RequestState. errorMessage is forwarded as the last argument to
        /// SaveSyncInformation on all three phases, not only on Errored. A pair that matches no
        /// case, such as a phase other than the three listed, returns without writing or saving
        /// anything.
        /// </summary>
        public static void LogFolderSyncStatus(ISyncProfile profile, FolderToSync folderToSync, FileSyncStatus syncStatus, string errorMessage, string folderName)
        {
            // The try covers both the trace write and the save, so a failure in either is counted
            // below. With a null profile, for example, the trace line is still written, and the
            // exception comes from reading profile.RequestState just after it.
            try
            {
                // Each outer case ends in its own break after the inner switch, so exactly one
                // folder branch runs per call and control never reaches the next folder kind.
                switch (folderToSync)
                {
                    case FolderToSync.DbDevices:
                        // All inner switches share one shape: Ended and Started map to
                        // StatusType.Completion, and Errored maps to StatusType.Error. A Started
                        // event is therefore stored with the Completion type, the same as Ended.
                        switch (syncStatus)
                        {
                            case FileSyncStatus.Ended:
                                // Started and Ended lines go through the overload that takes
                                // "demarc" as a leading argument, with text built from a fixed
                                // prefix and the enum member name. For this branch the text is
                                // END=ESync_DatabaseEnded.
                                DebugWriter.WriteLine("demarc", "END=ESync_" + SyncStatusCode.DatabaseEnded.ToString(), 1, 0x1d, new object[0]);
                                // The empty string in the fifth position is the same on every save
                                // in this method; only the code, the status type and errorMessage
                                // vary between branches.
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.DatabaseEnded, profile.RequestState.StatusInfo, StatusType.Completion, "", errorMessage);
                                break;

                            case FileSyncStatus.Errored:
                                // Error lines use a different overload with no "demarc" argument
                                // and wrap the code name in asterisks, so this branch writes one
                                // banner line around DatabaseErrored.
                                DebugWriter.WriteLine(string.Format("******************** {0} ********************", SyncStatusCode.DatabaseErrored), 1, 0x21, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.DatabaseErrored, profile.RequestState.StatusInfo, StatusType.Error, "", errorMessage);
                                break;

                            case FileSyncStatus.Started:
                                // Same shape as the Ended line but with the STARTED= prefix,
                                // giving STARTED=ESync_DatabaseStarted.
                                DebugWriter.WriteLine("demarc", "STARTED=ESync_" + SyncStatusCode.DatabaseStarted.ToString(), 1, 0x25, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.DatabaseStarted, profile.RequestState.StatusInfo, StatusType.Completion, "", errorMessage);
                                break;
                        }
                        // The breaks inside the inner switch only leave that switch; this one
                        // leaves the outer switch.
                        break;

                    // Files uses the File* codes with the same three-phase layout as DbDevices. A
                    // Files plus Errored call, for example, writes the FileErrored banner and
                    // saves FileErrored with StatusType.Error.
                    case FolderToSync.Files:
                        switch (syncStatus)
                        {
                            case FileSyncStatus.Ended:
                                DebugWriter.WriteLine("demarc", "END=ESync_" + SyncStatusCode.FileEnded.ToString(), 1, 0x30, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.FileEnded, profile.RequestState.StatusInfo, StatusType.Completion, "", errorMessage);
                                break;

                            case FileSyncStatus.Errored:
                                DebugWriter.WriteLine(string.Format("******************** {0} ********************", SyncStatusCode.FileErrored), 1, 0x34, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.FileErrored, profile.RequestState.StatusInfo, StatusType.Error, "", errorMessage);
                                break;

                            case FileSyncStatus.Started:
                                DebugWriter.WriteLine("demarc", "STARTED=ESync_" + SyncStatusCode.FileStarted.ToString(), 1, 0x38, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.FileStarted, profile.RequestState.StatusInfo, StatusType.Completion, "", errorMessage);
                                break;
                        }
                        break;

                    // Workareas maps to the WorkAreaStarted, WorkAreaEnded and WorkAreaErrored
                    // codes.
                    case FolderToSync.Workareas:
                        switch (syncStatus)
                        {
                            case FileSyncStatus.Ended:
                                DebugWriter.WriteLine("demarc", "END=ESync_" + SyncStatusCode.WorkAreaEnded.ToString(), 1, 0x43, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.WorkAreaEnded, profile.RequestState.StatusInfo, StatusType.Completion, "", errorMessage);
                                break;

                            case FileSyncStatus.Errored:
                                DebugWriter.WriteLine(string.Format("******************** {0} ********************", SyncStatusCode.WorkAreaErrored), 1, 0x47, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.WorkAreaErrored, profile.RequestState.StatusInfo, StatusType.Error, "", errorMessage);
                                break;

                            case FileSyncStatus.Started:
                                DebugWriter.WriteLine("demarc", "STARTED=ESync_" + SyncStatusCode.WorkAreaStarted.ToString(), 1, 0x4b, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.WorkAreaStarted, profile.RequestState.StatusInfo, StatusType.Completion, "", errorMessage);
                                break;
                        }
                        break;

                    // Folders maps to the Folder* codes. Apart from the code names and the integer
                    // literal on each trace call, its branches match the ones above.
                    case FolderToSync.Folders:
                        switch (syncStatus)
                        {
                            case FileSyncStatus.Ended:
                                DebugWriter.WriteLine("demarc", "END=ESync_" + SyncStatusCode.FolderEnded.ToString(), 1, 0x56, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.FolderEnded, profile.RequestState.StatusInfo, StatusType.Completion, "", errorMessage);
                                break;

                            case FileSyncStatus.Errored:
                                DebugWriter.WriteLine(string.Format("******************** {0} ********************", SyncStatusCode.FolderErrored), 1, 90, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.FolderErrored, profile.RequestState.StatusInfo, StatusType.Error, "", errorMessage);
                                break;

                            case FileSyncStatus.Started:
                                DebugWriter.WriteLine("demarc", "STARTED=ESync_" + SyncStatusCode.FolderStarted.ToString(), 1, 0x5e, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.FolderStarted, profile.RequestState.StatusInfo, StatusType.Completion, "", errorMessage);
                                break;
                        }
                        break;

                    // BackupFolder maps to the Backup* codes, so its trace lines read, for
                    // instance, STARTED=ESync_BackupStarted.
                    case FolderToSync.BackupFolder:
                        switch (syncStatus)
                        {
                            case FileSyncStatus.Ended:
                                DebugWriter.WriteLine("demarc", "END=ESync_" + SyncStatusCode.BackupEnded.ToString(), 1, 0x69, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.BackupEnded, profile.RequestState.StatusInfo, StatusType.Completion, "", errorMessage);
                                break;

                            case FileSyncStatus.Errored:
                                DebugWriter.WriteLine(string.Format("******************** {0} ********************", SyncStatusCode.BackupErrored), 1, 0x6d, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.BackupErrored, profile.RequestState.StatusInfo, StatusType.Error, "", errorMessage);
                                break;

                            case FileSyncStatus.Started:
                                DebugWriter.WriteLine("demarc", "STARTED=ESync_" + SyncStatusCode.BackupStarted.ToString(), 1, 0x71, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.BackupStarted, profile.RequestState.StatusInfo, StatusType.Completion, "", errorMessage);
                                break;
                        }
                        break;

                    // Assets and AssetFolder are separate cases with separate code families,
                    // Asset* here and AssetFolder* below. A caller must pass the exact folder kind
                    // to get the matching record.
                    case FolderToSync.Assets:
                        switch (syncStatus)
                        {
                            case FileSyncStatus.Ended:
                                DebugWriter.WriteLine("demarc", "END=ESync_" + SyncStatusCode.AssetEnded.ToString(), 1, 0x7c, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.AssetEnded, profile.RequestState.StatusInfo, StatusType.Completion, "", errorMessage);
                                break;

                            case FileSyncStatus.Errored:
                                DebugWriter.WriteLine(string.Format("******************** {0} ********************", SyncStatusCode.AssetErrored), 1, 0x80, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.AssetErrored, profile.RequestState.StatusInfo, StatusType.Error, "", errorMessage);
                                break;

                            case FileSyncStatus.Started:
                                DebugWriter.WriteLine("demarc", "STARTED=ESync_" + SyncStatusCode.AssetStarted.ToString(), 1, 0x84, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.AssetStarted, profile.RequestState.StatusInfo, StatusType.Completion, "", errorMessage);
                                break;
                        }
                        break;

                    case FolderToSync.AssetFolder:
                        switch (syncStatus)
                        {
                            case FileSyncStatus.Ended:
                                DebugWriter.WriteLine("demarc", "END=ESync_" + SyncStatusCode.AssetFolderEnded.ToString(), 1, 0x8f, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.AssetFolderEnded, profile.RequestState.StatusInfo, StatusType.Completion, "", errorMessage);
                                break;

                            case FileSyncStatus.Errored:
                                DebugWriter.WriteLine(string.Format("******************** {0} ********************", SyncStatusCode.AssetFolderErrored), 1, 0x93, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.AssetFolderErrored, profile.RequestState.StatusInfo, StatusType.Error, "", errorMessage);
                                break;

                            case FileSyncStatus.Started:
                                DebugWriter.WriteLine("demarc", "STARTED=ESync_" + SyncStatusCode.AssetFolderStarted.ToString(), 1, 0x97, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.AssetFolderStarted, profile.RequestState.StatusInfo, StatusType.Completion, "", errorMessage);
                                break;
                        }
                        break;

                    // AssetConfigInfo uses the AssetConfigInfo* codes, whose full names appear in
                    // the trace text, for example END=ESync_AssetConfigInfoEnded.
                    case FolderToSync.AssetConfigInfo:
                        switch (syncStatus)
                        {
                            case FileSyncStatus.Ended:
                                DebugWriter.WriteLine("demarc", "END=ESync_" + SyncStatusCode.AssetConfigInfoEnded.ToString(), 1, 0xa3, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.AssetConfigInfoEnded, profile.RequestState.StatusInfo, StatusType.Completion, "", errorMessage);
                                break;

                            case FileSyncStatus.Errored:
                                DebugWriter.WriteLine(string.Format("******************** {0} ********************", SyncStatusCode.AssetConfigInfoErrored), 1, 0xa7, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.AssetConfigInfoErrored, profile.RequestState.StatusInfo, StatusType.Error, "", errorMessage);
                                break;

                            case FileSyncStatus.Started:
                                DebugWriter.WriteLine("demarc", "STARTED=ESync_" + SyncStatusCode.AssetConfigInfoStarted.ToString(), 1, 0xab, new object[0]);
                                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.AssetConfigInfoStarted, profile.RequestState.StatusInfo, StatusType.Completion, "", errorMessage);
                                break;
                        }
                        break;
                }
            }
            catch
            {
                // The counter is incremented before rethrowing, so exceptions from tracing or
                // saving still show up in the service's exception count even when a caller handles
                // them.
                JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
                // The bare throw rethrows the caught exception with its original stack trace, so
                // the caller sees the DebugWriter or SaveSyncInformation failure itself rather
                // than a new exception.
                throw;
            }
        }
    }
}
