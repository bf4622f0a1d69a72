/*
 * Reacts to File Sync orchestrator and provider events during a hash-mode sync run. State and
 * progress events go to the peer notification strategy and to the service's hash-mode state
 * object. Provider events bump performance counters and append FileSyncStatusInfo records to the
 * change lists held by the DrareZa service given at construction. Several handlers catch any
 * exception, write it to the console with the sender and arguments, pass it to the Log Policy, and
 * rethrow it so the sync code that raised the event still sees the failure.
 */
namespace Jallavik.Sync.SyncServices
{
    using System;
    using System.IO;

    using Jallavik.FileSync.Common;
    using Jallavik.Sync.Entities;
    using Jallavik.Sync.Framework;
    using Jallavik.WindowsServices.Common;
    using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
    using Microsoft.Synchronization.Extended;
    using Microsoft.Synchronization.Files.Extended;

    internal class HashModeFileSyncServiceEventHandler : BaseFileSyncServiceEventHandler
    {
        #region Constructors

        /// <summary>
        /// The service is kept by the base class and is read below as _service for its profile,
        /// state object and change lists.
        /// </summary>
        internal HashModeFileSyncServiceEventHandler(DrareZa service)
            : base(service)
        {
        }

        #endregion Constructors

        #region Events

        internal void SyncAgent_StateChanged(object sender, SyncOrchestratorStateChangedEventArgs e)
        {
            // A state change is passed as the second argument with null progress; the progress
            // handler below does the reverse, so the notification strategy can tell the two kinds
            // of event apart.
            ESyncNotificationStrategyPeerHandler.OnPeerFileSyncProgressHashMode(null, e, this._service.SyncProfile);
            // The event is stamped with the remote server name and the current UTC time before it
            // is raised on the shared hash-mode state.
            this._service.InstanceHashModeState.RaiseSyncOrchestratorStateChangedEvent(this._service.GetRemoteServerName(), e, DateTime.UtcNow);

            DebugWriter.WriteLine("remfilesync", String.Format("OldState={0}, NewState={1}", e.OldState, e.NewState));
        }

        internal void SyncAgent_SessionProgress(object sender, SyncStagedProgressEventArgs e)
        {
            ESyncNotificationStrategyPeerHandler.OnPeerFileSyncProgressHashMode(e, null, this._service.SyncProfile);
            this._service.InstanceHashModeState.RaiseSyncStagedProgressEvent(this._service.GetRemoteServerName(), e, DateTime.UtcNow);

            DebugWriter.WriteLine("remfilesync", String.Format("Stage={0}, CompletedWork={1}, TotalWork={2}", e.Stage, e.CompletedWork, e.TotalWork), 5);
        }

        internal void OnApplyingChange(object sender, ApplyingChangeEventArgs e)
        {
            JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncApplyingChangeCounter();
            DebugWriter.WriteUnformattedLine("remfilesync", $"OnApplyingChange()> ChangeType={e.ChangeType},\r\n CurrentFileData={StateExtractor.GetPropertyValues(e.CurrentFileData, 200, 3)},\r\n NewFileData={StateExtractor.GetPropertyValues(e.NewFileData, 200, 3)},\r\n SkipChange={e.SkipChange}", 3);

            // Only these four change types are recorded; any other type is counted and logged but
            // not added. Creates take the new file's path, while deletes and overwrites take the
            // current one.
            switch (e.ChangeType)
            {
                case ChangeType.Create:
                    this._service.AddChanges(e.NewFileData.RelativePath, "New");
                    break;

                case ChangeType.Delete:
                    this._service.AddChanges(e.CurrentFileData.RelativePath, "Delete");
                    break;

                case ChangeType.Overwrite:
                    this._service.AddChanges(e.CurrentFileData.RelativePath, "Overwrite");
                    break;

                case ChangeType.Rename:
                    // A rename is stored as one entry, for example docs/a.txt as docs/b.txt.
                    this._service.AddChanges(e.CurrentFileData.RelativePath + " as " + e.NewFileData.RelativePath, "Rename");
                    break;
            }
        }

        public void OnItemConflicting(object sender, ItemConflictingEventArgs args)
        {
            try
            {
                JallavikWinServicePerfCounters.Default.IncrementPeerServerFileSyncItemConflictCounter();
                DebugWriter.WriteUnformattedLine("remfilesync", $"OnItemConflicting()> DestinationChange={StateExtractor.GetPropertyValues(args.DestinationChange, 200, 3)},\r\n DestinationChangeData={StateExtractor.GetPropertyValues(args.DestinationChangeData, 200, 3)},\r\n SourceChange={StateExtractor.GetPropertyValues(args.SourceChange, 200, 3)},\r\n SourceChangeData={StateExtractor.GetPropertyValues(args.SourceChangeData, 200, 3)}", 3);

                // Only an explicit DestinationWins policy keeps the destination copy; every other
                // policy value resolves the conflict in favour of the source.
                if (this._service.SyncProfile.ConflictResolutionPolicy == ConflictResolution.DestinationWins)
                {
                    args.SetResolutionAction(ConflictResolutionAction.DestinationWins);
                }
                else
                {
                    args.SetResolutionAction(ConflictResolutionAction.SourceWins);
                }

                DebugWriter.WriteUnformattedLine("remfilesync", $"SetResolutionAction as {this._service.SyncProfile.ConflictResolutionPolicy}", 1);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, "C:\\Git\\v920\\CMS\\CoreService\\Jallavik.Sync.SyncService\\FileSync\\FileSyncServiceEventHandlers\\HashModeFileSyncServiceEventHandler.cs", 85, sender, args);
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
        }

        public void OnSkippedChange(object sender, SkippedChangeEventArgs args)
        {
            try
            {
                // The message is built first so it can be reused both in the logged exception text
                // and in the plain debug line below.
                string message = $@"OnSkippedChange()> ChangeType={args.ChangeType}, CurrentFilePath={ReadSafe.GetString(args.CurrentFilePath)}, NewFilePath={ReadSafe.GetString(args.NewFilePath)}, SkipReason={args.SkipReason}";

                // A skipped change is only recorded for retry when it has a new path; skips
                // without one are logged only.
                if (args.NewFilePath != null)
                {
                    string syncDirRoot = ((FileSyncProvider)sender).RootDirectoryPath;

                    FileSyncStatusInfo e = new FileSyncStatusInfo()
                    {
                        ChangeData = "Skipped file change " + args.NewFilePath + " because " + args.SkipReason.ToString(),
                        ChangeType = args.ChangeType.ToString(),
                        EWSServerName = ServiceConfiguration.GetHostName(),
                        CurrentFilePath = args.CurrentFilePath,
                        NewFilePath = args.NewFilePath,
                        Exception = args.Exception,
                        SkipReason = FileSyncTranslator.TranslateHashMode(args.SkipReason)
                    };
                    // The record's paths are adjusted here so that a later retry can use them.
                    FileSyncStatusInfoHelper.FixPathsForSyncRetry(e);

                    this._service.SkippedChangeList.Add(e);
                }

                if (args.Exception != null)
                {
                    InternalFileSyncException secondInternalException = new InternalFileSyncException($"{message}. {args.Exception.ToString()}");
                    // Both strings are lowercased so the check ignores case. Exceptions whose text
                    // contains this phrase are silently dropped, and all others are written as
                    // warnings.
                    if (secondInternalException.ToString().ToLower().IndexOf("This is a Microsoft File Sync Framework bug which can be ignored".ToLower()) == -1)
                    {
                        DebugWriter.WriteLine("warning", secondInternalException.ToString());
                    }
                }
                else
                {
                    DebugWriter.WriteUnformattedLine("remfilesync", message, 1);
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, "C:\\Git\\v920\\CMS\\CoreService\\Jallavik.Sync.SyncService\\FileSync\\FileSyncServiceEventHandlers\\HashModeFileSyncServiceEventHandler.cs", 138, sender, args);
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
        }

        public void OnAppliedChange(object sender, AppliedChangeEventArgs args)
        {
            JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncAppliedChangeCounter();
            DebugWriter.WriteUnformattedLine("remfilesync", $"OnAppliedChange()> {StateExtractor.GetPropertyValues(args, 1000, 3)}", 3);

            // The sender must be a FileSyncProvider, otherwise this cast throws. Its root folder
            // is the base for the relative paths in the event.
            string syncDirRoot = ((FileSyncProvider)sender).RootDirectoryPath;

            // default folder permissions to root sync folder's permissions
            switch (args.ChangeType)
            {
                case ChangeType.Create:
                case ChangeType.Overwrite:
                case ChangeType.Rename:
                    // set folder permissions if needed
                    if (Directory.Exists(Path.Combine(syncDirRoot, args.NewFilePath)))
                    {
                        // A new or renamed folder takes the security settings of the sync root
                        // folder.
                        FileSyncUtils.CopyDirectorySecurity(Path.Combine(syncDirRoot, args.NewFilePath), syncDirRoot);
                    }
                    else
                    {
                        // set file permissions if needed - performing this action will
                        // prevent an extra file sync pass until the next polling time in
                        // order to kick off a bilateral sync that will update permissions
                        FileSyncUtils.ChangePermissions(Path.Combine(syncDirRoot, args.NewFilePath), syncDirRoot);
                    }

                    // Deletes and other change types skip the permission step because there is no
                    // new item to adjust.
                    break;
            }

            FileSyncStatusInfo e = null;
            // The record prefers the new path and falls back to the old one. If both are null,
            // nothing is added to ApplyingChangeList.
            if (args.NewFilePath != null)
            {
                e = new FileSyncStatusInfo()
                {
                    ChangeData = Path.Combine(syncDirRoot, args.NewFilePath),
                    ChangeType = args.ChangeType.ToString(),
                    EWSServerName = ServiceConfiguration.GetHostName(),
                    CurrentFilePath = args.OldFilePath,
                    NewFilePath = args.NewFilePath
                };
            }
            else if (args.OldFilePath != null)
            {
                e = new FileSyncStatusInfo()
                {
                    ChangeData = Path.Combine(syncDirRoot, args.OldFilePath),
                    ChangeType = args.ChangeType.ToString(),
                    EWSServerName = ServiceConfiguration.GetHostName(),
                    CurrentFilePath = args.OldFilePath,
                    NewFilePath = args.NewFilePath
                };
            }

            if (e != null)
            {
                this._service.ApplyingChangeList.Add(e);
            }
        }

        internal void OnDetectingChanges(object sender, DetectingChangesEventArgs e)
        {
            try
            {
                JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncDetectingChangeCounter();
                string syncDirRoot = ((FileSyncProvider)sender).RootDirectoryPath;

                // Only the folder being scanned is recorded here; the counts arrive later through
                // OnDetectedChanges into the same list.
                FileSyncStatusInfo details = new FileSyncStatusInfo()
                {
                    ChangeData = "Detecting path=" + e.DirectoryPath,
                    EWSServerName = ServiceConfiguration.GetHostName()
                };

                // capture the detection of change in files and folder
                this._service.DetectingChangeList.Add(details);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, "C:\\Git\\v920\\CMS\\CoreService\\Jallavik.Sync.SyncService\\FileSync\\FileSyncServiceEventHandlers\\HashModeFileSyncServiceEventHandler.cs", 204, sender, e);
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
        }

        public void OnDetectedChanges(object sender, DetectedChangesEventArgs args)
        {
            try
            {
                JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncDetectedChangeCounter();
                string syncDirRoot = ((FileSyncProvider)sender).RootDirectoryPath;
                // The totals are summed for ChangeType. For example, 3 folders and 10 files give "
                // Total scanned = 13".
                FileSyncStatusInfo details = new FileSyncStatusInfo()
                {
                    ChangeData = "Total directories scanned for path " + syncDirRoot + " " + args.TotalDirectoriesFound.ToString() + "Total files scanned " + args.TotalFilesFound.ToString(),
                    ChangeType = $" Total scanned = {args.TotalDirectoriesFound + args.TotalFilesFound}",
                    EWSServerName = ServiceConfiguration.GetHostName()
                };

                // capture the detection of change in files and folder
                this._service.DetectingChangeList.Add(details);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, "C:\\Git\\v920\\CMS\\CoreService\\Jallavik.Sync.SyncService\\FileSync\\FileSyncServiceEventHandlers\\HashModeFileSyncServiceEventHandler.cs", 230, sender, args);
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
        }

        public void OnSkippedFileDetect(object sender, SkippedFileDetectEventArgs args)
        {
            try
            {
                DebugWriter.WriteUnformattedLine("remfilesync", $"OnSkippedFileDetect()> {StateExtractor.GetPropertyValues(args, 1000, 3)}", 3);

                string syncDirRoot = ((FileSyncProvider)sender).RootDirectoryPath;
                FileSyncStatusInfo details = new FileSyncStatusInfo()
                {
                    ChangeData = "File path skipped " + args.FilePath,
                    ChangeType = "Skip Reason" + args.SkipReason,
                    EWSServerName = ServiceConfiguration.GetHostName(),
                    CurrentFilePath = args.FilePath,
                    Exception = args.Exception,
                    SkipReason = FileSyncTranslator.TranslateHashMode(args.SkipReason)
                };
                // Like skipped changes, skipped detections get their paths adjusted for a later
                // retry before they are stored.
                FileSyncStatusInfoHelper.FixPathsForSyncRetry(details);

                // If the service or its list is missing, the record is dropped with a warning
                // instead of throwing inside the sync callback.
                if ((this._service != null) && (this._service.SkippedChangeList != null))
                {
                    this._service.SkippedChangeList.Add(details);
                }
                else
                {
                    DebugWriter.WriteLine(WriterCategories.Join("filesync", "esync", "warning"), "_service or _service.SkippedChangeList is NULL.");
                }
            }
            catch (Exception ex)
            {
                // The exception is logged with the sender and arguments, passed to the Log Policy,
                // and then rethrown to the code that raised the event.
                ConsoleWriter.WriteLine(ex, "C:\\Git\\v920\\CMS\\CoreService\\Jallavik.Sync.SyncService\\FileSync\\FileSyncServiceEventHandlers\\HashModeFileSyncServiceEventHandler.cs", 267, sender, args);
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
        }
        #endregion Events
    }
}
