/*
 * Receives the file sync framework's orchestrator and provider events for one DrareZa service. It
 * turns them into progress notifications, performance counter increments, debug log lines and
 * FileSyncStatusInfo records, appended to the service's skipped, applying and detecting lists.
 * Orchestrator state and stage events are forwarded at once and also pushed into the service's
 * classic state with a UTC timestamp. Handlers that need the sync root cast the sender to
 * FileSyncProvider, so they must be attached to such a provider. Five handlers catch any failure,
 * log it through "Log Policy" and rethrow it to the code that raised the event.
 */
using Jallavik.ASM.AssetConfig;
using Jallavik.FileSync.Common;
using Jallavik.WindowsServices.Common;
using Jallavik.Sync.SyncServices;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using Microsoft.Synchronization;
using Microsoft.Synchronization.Files;
using System;
using System.IO;
using Changetype = Microsoft.Synchronization.Files.ChangeType;

using ConflictResolution = Jallavik.FileSync.Common.ConflictResolution;

namespace Jallavik.Sync.SyncServices
{
    class ClassicFileSyncServiceEventHandler : BaseFileSyncServiceEventHandler
    {
        /// <summary>
        /// _service comes from the base class; every handler dereferences it without a check except
        /// OnSkippedFileDetect.
        /// </summary>
        internal ClassicFileSyncServiceEventHandler(DrareZa service)
            : base(service)
        { }

        /// <summary>
        /// Passes the state args with null stage args, while SyncAgent_SessionProgress does the
        /// reverse. Each call to OnPeerFileSyncProgressClassic therefore gets exactly one non-null
        /// event.
        /// </summary>
        internal void SyncAgent_StateChanged(object sender, SyncOrchestratorStateChangedEventArgs e)
        {
            // Sync progress is now sent in immediate mode without waiting for sync to complete.
            ESyncNotificationStrategyPeerHandler.OnPeerFileSyncProgressClassic(null, e, _service.SyncProfile);

            // Update circular buffer of last n events
            _service.InstanceClassicState.RaiseSyncOrchestratorStateChangedEvent(_service.GetRemoteServerName(), e, System.DateTime.UtcNow);

            DebugWriter.WriteLine(WriterCategories.REMFILESYNC, string.Format("OldState={0}, NewState={1}", e.OldState, e.NewState), 1, 21);
        }

        internal void SyncAgent_SessionProgress(object sender, SyncStagedProgressEventArgs e)
        {
            // Sync progress is now sent in immediate mode without waiting for sync to complete.
            ESyncNotificationStrategyPeerHandler.OnPeerFileSyncProgressClassic(e, null, _service.SyncProfile);

            // Update circular buffer of last n events
            _service.InstanceClassicState.RaiseSyncStagedProgressEvent(_service.GetRemoteServerName(), e, System.DateTime.UtcNow);

            DebugWriter.WriteLine(WriterCategories.REMFILESYNC, string.Format("Stage={0}, CompletedWork={1}, TotalWork={2}", e.Stage, e.CompletedWork, e.TotalWork), 5, 29);
        }

        /// <summary>
        /// Counts the change and records it with the service under a label. A create uses the new
        /// path, a delete or update the current path, and a rename joins both, e.g. "docs\a.txt as
        /// docs\b.txt" labelled "Rename". Any other change type is counted and logged but not
        /// recorded. Nothing here sets SkipChange.
        /// </summary>
        internal void OnApplyingChange(object sender, ApplyingChangeEventArgs e)
        {
            JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncApplyingChangeCounter();

            DebugWriter.WriteUnformattedLine(WriterCategories.REMFILESYNC, string.Format(
                "OnApplyingChange()> ChangeType={0},\r\n CurrentFileData={1},\r\n NewFileData={2},\r\n SkipChange={3}",
                e.ChangeType,
                StateExtractor.GetPropertyValues(e.CurrentFileData, 200),
                StateExtractor.GetPropertyValues(e.NewFileData, 200),
                e.SkipChange),
                3);

            // Create reads only NewFilePath's data, while delete and update read only
            // CurrentFileData, so each case touches just the side its change type fills in.
            switch (e.ChangeType)
            {
                case Changetype.Create:
                    _service.AddChanges(e.NewFileData.RelativePath, "New");
                    break;

                case Changetype.Delete:
                    _service.AddChanges(e.CurrentFileData.RelativePath, "Delete");
                    break;

                case Changetype.Update:
                    _service.AddChanges(e.CurrentFileData.RelativePath, "Overwrite");
                    break;

                case Changetype.Rename:
                    _service.AddChanges(e.CurrentFileData.RelativePath + " as " + e.NewFileData.RelativePath, "Rename");
                    break;
            }
        }

        public void OnItemConflicting(
            object sender,
            ItemConflictingEventArgs args)
        {
            try
            {
                JallavikWinServicePerfCounters.Default.IncrementPeerServerFileSyncItemConflictCounter();

                DebugWriter.WriteUnformattedLine(WriterCategories.REMFILESYNC,
                    string.Format("OnItemConflicting()> DestinationChange={0},\r\n DestinationChangeData={1},\r\n SourceChange={2},\r\n SourceChangeData={3}",
                    StateExtractor.GetPropertyValues(args.DestinationChange, 200),
                    StateExtractor.GetPropertyValues(args.DestinationChangeData, 200),
                    StateExtractor.GetPropertyValues(args.SourceChange, 200),
                    StateExtractor.GetPropertyValues(args.SourceChangeData, 200)),
                    3);

                // Any policy other than DestinationWins resolves the conflict as SourceWins. The
                // policy is read from the profile for each conflict, not cached.
                if (_service.SyncProfile.ConflictResolutionPolicy == ConflictResolution.DestinationWins)
                {
                    args.SetResolutionAction(ConflictResolutionAction.DestinationWins);
                }
                else
                {
                    args.SetResolutionAction(ConflictResolutionAction.SourceWins);
                }

                DebugWriter.WriteUnformattedLine(WriterCategories.REMFILESYNC,
                    string.Format("SetResolutionAction as {0}", _service.SyncProfile.ConflictResolutionPolicy));

            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, sender, args);
                ExceptionPolicy.HandleException(ex, "Log Policy");
                // A bare throw keeps the original stack trace while returning the failure to the
                // caller that raised the event.
                throw;
            }
        }

        /// <summary>
        /// Builds one message for logging. When the skip has a new path, it also adds a
        /// FileSyncStatusInfo to SkippedChangeList after passing it through FixPathsForSyncRetry. A
        /// skip with a null NewFilePath is logged but never listed.
        /// </summary>
        public void OnSkippedChange(
            object sender,
            Microsoft.Synchronization.Files.SkippedChangeEventArgs args)
        {
            try
            {
                // ReadSafe.GetString is used only for this message text; the record below stores
                // the raw path values, nulls included.
                string skippedMessage = string.Format("OnSkippedChange()> ChangeType={0}, CurrentFilePath={1}, NewFilePath={2}, SkipReason={3}",
                        args.ChangeType, ReadSafe.GetString(args.CurrentFilePath), ReadSafe.GetString(args.NewFilePath), args.SkipReason);

                if (args.NewFilePath != null)
                {
                    string rootDirPath = ((Microsoft.Synchronization.Files.FileSyncProvider)sender).RootDirectoryPath;
                    FileSyncStatusInfo fileSyncStatusInfo = new FileSyncStatusInfo
                    {
                        ChangeData = "Skipped file change " + args.NewFilePath + " because " + args.SkipReason.ToString(),
                        ChangeType = args.ChangeType.ToString(),
                        EWSServerName = ServiceConfiguration.GetHostName(),
                        CurrentFilePath = args.CurrentFilePath,
                        NewFilePath = args.NewFilePath,
                        Exception = args.Exception,
                        SkipReason = FileSyncTranslator.TranslateClassic(args.SkipReason)
                    };

                    FileSyncStatusInfoHelper.FixPathsForSyncRetry(fileSyncStatusInfo);

                    _service.SkippedChangeList.Add(fileSyncStatusInfo);
                }

                // A skip carrying an exception is logged as a warning with the full exception
                // text. If that text contains the ignorable-bug phrase, nothing is logged; both
                // sides are lowered first, so the check ignores case. A skip without an exception
                // goes to the ordinary sync log instead.
                if (args.Exception != null)
                {
                    InternalFileSyncException ex = new InternalFileSyncException(skippedMessage + ". " +
                        args.Exception.ToString());

                    if (ex.ToString().ToLower().IndexOf("This is a Microsoft File Sync Framework bug which can be ignored".ToLower()) == -1)
                    {
                        DebugWriter.WriteLine(WriterCategories.WARNING, ex.ToString());
                    }
                }
                else
                {
                    DebugWriter.WriteUnformattedLine(WriterCategories.REMFILESYNC, skippedMessage);
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, sender, args);
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
        }

        /// <summary>
        /// Gives applied items their permissions relative to the sync root, then adds one record to
        /// ApplyingChangeList. The record is keyed on the new path when there is one, else the old
        /// path; with neither, nothing is added. Exceptions are not caught here, so a failing
        /// permission call reaches whoever raised the event.
        /// </summary>
        public void OnAppliedChange(
            object sender,
            Microsoft.Synchronization.Files.AppliedChangeEventArgs args)
        {
            JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncAppliedChangeCounter();

            DebugWriter.WriteUnformattedLine(WriterCategories.REMFILESYNC, string.Format("OnAppliedChange()> {0}", StateExtractor.GetPropertyValues(args)), 3);

            string rootDirPath = ((Microsoft.Synchronization.Files.FileSyncProvider)sender).RootDirectoryPath;
            Microsoft.Synchronization.Files.ChangeType changetype;

            switch (args.ChangeType)
            {
                case Changetype.Create:
                case Changetype.Update:
                case Changetype.Rename:
                    // Path.Combine throws on a null path, so these three change types rely on
                    // NewFilePath being set. Example: root "D:\Sync" and new path "docs\a.txt"
                    // give "D:\Sync\docs\a.txt". A directory goes to CopyDirectorySecurity,
                    // anything else to ChangePermissions, each with the root.
                    if (System.IO.Directory.Exists(System.IO.Path.Combine(rootDirPath, args.NewFilePath)))
                        FileSyncUtils.CopyDirectorySecurity(System.IO.Path.Combine(rootDirPath, args.NewFilePath), rootDirPath);
                    else
                        FileSyncUtils.ChangePermissions(System.IO.Path.Combine(rootDirPath, args.NewFilePath), rootDirPath);
                    break;
            }

            FileSyncStatusInfo o = null;

            // Both branches fill the same fields and differ only in which path builds ChangeData.
            // Example: a change with OldFilePath "docs\a.txt" and no new path gives ChangeData
            // "D:\Sync\docs\a.txt", CurrentFilePath "docs\a.txt" and NewFilePath null.
            if (args.NewFilePath != null)
            {
                o = new FileSyncStatusInfo();
                o.ChangeData = System.IO.Path.Combine(rootDirPath, args.NewFilePath);
                changetype = args.ChangeType;
                o.ChangeType = changetype.ToString();
                o.EWSServerName = ServiceConfiguration.GetHostName();
                o.CurrentFilePath = args.OldFilePath;
                o.NewFilePath = args.NewFilePath;
            }
            else if (args.OldFilePath != null)
            {
                o = new FileSyncStatusInfo();
                o.ChangeData = System.IO.Path.Combine(rootDirPath, args.OldFilePath);
                changetype = args.ChangeType;
                o.ChangeType = changetype.ToString();
                o.EWSServerName = ServiceConfiguration.GetHostName();
                o.CurrentFilePath = args.OldFilePath;
                o.NewFilePath = args.NewFilePath;
            }

            if (o != null)
            {
                _service.ApplyingChangeList.Add(o);
            }
        }

        /// <summary>
        /// Adds one record per directory-scan notice, e.g. ChangeData "Detecting
        /// path=D:\Sync\docs", carrying only the host name besides; no change type or paths are
        /// set.
        /// </summary>
        internal void OnDetectingChanges(
            object sender,
           Microsoft.Synchronization.Files.DetectingChangesEventArgs e)
        {
            try
            {
                JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncDetectingChangeCounter();

                string rootDirPath = ((Microsoft.Synchronization.Files.FileSyncProvider)sender).RootDirectoryPath;

                var o = new FileSyncStatusInfo
                {
                    ChangeData = "Detecting path=" + e.DirectoryPath,
                    EWSServerName = ServiceConfiguration.GetHostName()
                };

                _service.DetectingChangeList.Add(o);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, sender, e);
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
        }
        /// <summary>
        /// Scan totals go to DetectingChangeList as well, not to a list of their own. Example: 3
        /// directories and 10 files under D:\Sync give ChangeData "Total directories scanned for
        /// path D:\Sync 3Total files scanned 10" and ChangeType " Total scanned = 13".
        /// </summary>
        public void OnDetectedChanges(
            object sender,
            DetectedChangesEventArgs args)
        {
            try
            {
                JallavikWinServicePerfCounters.Default.IncrementPeerServerLocalFileSyncDetectedChangeCounter();

                string rootDirPath = ((Microsoft.Synchronization.Files.FileSyncProvider)sender).RootDirectoryPath;

                var o = new FileSyncStatusInfo
                {
                    ChangeData = "Total directories scanned for path " + rootDirPath + " " + args.TotalDirectoriesFound + "Total files scanned " + args.TotalFilesFound,
                    ChangeType = " Total scanned = " + (args.TotalDirectoriesFound + args.TotalFilesFound),
                    EWSServerName = ServiceConfiguration.GetHostName()
                };
                _service.DetectingChangeList.Add(o);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, sender, args);
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
        }

        /// <summary>
        /// Records a file that change detection skipped, storing only its FilePath as the current
        /// path. Unlike OnSkippedChange, it lists every such skip regardless of paths.
        /// </summary>
        public void OnSkippedFileDetect(object sender, SkippedFileDetectEventArgs args)
        {
            try
            {
                DebugWriter.WriteUnformattedLine(
                    WriterCategories.REMFILESYNC,
                    string.Format("OnSkippedFileDetect()> {0}", StateExtractor.GetPropertyValues(args)),
                    3);

                string rootDirPath = ((Microsoft.Synchronization.Files.FileSyncProvider)sender).RootDirectoryPath;

                var fileSyncStatusInfo = new FileSyncStatusInfo
                {
                    ChangeData = "File path skipped " + args.FilePath,
                    ChangeType = "Skip Reason" + args.SkipReason,
                    EWSServerName = ServiceConfiguration.GetHostName(),
                    CurrentFilePath = args.FilePath,
                    Exception = args.Exception,
                    SkipReason = FileSyncTranslator.TranslateClassic(args.SkipReason)
                };

                FileSyncStatusInfoHelper.FixPathsForSyncRetry(fileSyncStatusInfo);

                // The only null guard on _service in this class: a null service or list turns the
                // record into a warning line instead of a NullReferenceException.
                if (_service != null && _service.SkippedChangeList != null)
                {
                    _service.SkippedChangeList.Add(fileSyncStatusInfo);
                }
                else
                {
                    DebugWriter.WriteLine(WriterCategories.Join(WriterCategories.FILESYNC, WriterCategories.ESYNC, WriterCategories.WARNING), "_service or _service.SkippedChangeList is NULL.");
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, sender, args);
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
        }
    }
}
