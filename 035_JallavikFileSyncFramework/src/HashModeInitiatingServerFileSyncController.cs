namespace Jallavik.FileSync.Framework
{
    #region Using Directives
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Text;
    using Common;
    using WindowsServices.Common;
    using Jallavik.Sync.Framework;
    using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
    using Microsoft.Synchronization.Extended;
    #endregion

    /// <summary>
    /// This class performs synchronization. Analyzes agreements and configures
    /// a partner list for service to process.
    /// </summary>
    public class HashModeInitiatingServerFileSyncController : BaseInitiatingServerFileSyncController
    {
        #region constant and statics

        #endregion

        #region members

        List<SyncSessionStatistics> _localSessionStatistics = new List<SyncSessionStatistics>();
        List<SyncSessionStatistics> _remoteSessionStatistics = new List<SyncSessionStatistics>();

        #region public props

        public List<SyncSessionStatistics> LocalSessionStatistics
        {
            get { return _localSessionStatistics; }
        }
        public List<SyncSessionStatistics> RemoteSessionStatistics
        {
            get { return _remoteSessionStatistics; }
        }

        #endregion
        #endregion


        public event Action<SyncStagedProgressEventArgs, SyncOrchestratorStateChangedEventArgs> SessionProgressEvent;

        void RaiseSessionProgressEvent(SyncStagedProgressEventArgs e1, SyncOrchestratorStateChangedEventArgs e2)
        {
            if (this.SessionProgressEvent != null)
            {
                // A failing subscriber is only written to the console. Progress reporting
                // therefore cannot abort the sync.
                try { this.SessionProgressEvent(e1, e2); }
                catch (Exception exc) { ConsoleWriter.WriteLine(exc); }
            }
        }

        #region public methods

        /// <summary>
        /// Runs one sync pass between the two providers and returns the merged statistics. Both
        /// providers must be the hash-mode local and remote types, or the casts below throw
        /// InvalidCastException before any handler is attached.
        /// </summary>
        public SyncOperationStatistics Synchronize(KnowledgeSyncProvider sourceProvider, KnowledgeSyncProvider destinationProvider, ISyncProfile syncParams, SyncDirection syncDir, FolderToSync folderToSync, string localFolderPath, string remoteFolderPath)
        {
            var localProvider = (HashModeInitiatingServerLocalFileSyncProvider)sourceProvider;
            var remoteProvider = (HashModeInitiatingServerRemoteFileSyncProvider)destinationProvider;
            // The change lists are rebuilt on every call, so each run saves only its own entries.
            // They are created before the handlers are attached because those handlers add to
            // them.
            _applyingChangeList = new FileSyncStatusInfoList(OperationType.Applying, DateTime.UtcNow);
            _skippedChangeList = new FileSyncStatusInfoList(OperationType.Skipped, DateTime.UtcNow);
            _appliedChangeList = new FileSyncStatusInfoList(OperationType.Applied, DateTime.UtcNow);
            _detectedChangeList = new FileSyncStatusInfoList(OperationType.Detected, DateTime.UtcNow);
            _detectingChangeList = new FileSyncStatusInfoList(OperationType.Detecting, DateTime.UtcNow);
            CreateProviderEventHandlers(localProvider, remoteProvider);

            // Conflicts are left to the application and resolved in OnItemConflicting
            localProvider.Configuration.ConflictResolutionPolicy = ConflictResolutionPolicy.ApplicationDefined;
            localProvider.DestinationCallbacks.ItemConflicting += new EventHandler<ItemConflictingEventArgs>(OnItemConflicting);

            remoteProvider.Configuration.ConflictResolutionPolicy = ConflictResolutionPolicy.ApplicationDefined;
            remoteProvider.DestinationCallbacks.ItemConflicting += new EventHandler<ItemConflictingEventArgs>(OnItemConflicting);

            // The statistics lists are cleared at the start of each run, so after Synchronize they
            // hold only this run's sessions. Callers get the live lists, not copies.
            _localSessionStatistics.Clear();
            _remoteSessionStatistics.Clear();

            try
            {
                _profile = syncParams;
                SyncOperationStatistics syncStats = null;

                DebugWriter.WriteLine("filesync", string.Format("Sync direction is {0}, {1}.", syncDir, _profile.SyncDirection));

                // start the sync operation
                try
                {
                    // Create a sync orchestrator and set source, destination, and direction
                    SyncOrchestrator syncAgent = new SyncOrchestrator();

                    syncAgent.LocalProvider = (SyncProvider)sourceProvider;
                    syncAgent.RemoteProvider = (SyncProvider)destinationProvider;
                    // OneWay maps to DownloadAndUpload. A profile set to Download, with any
                    // syncDir other than OneWay, maps to Download.
                    if (syncDir == SyncDirection.OneWay || (_profile != null && _profile.SyncDirection == SyncDirection.Download))
                    {
                        if (syncDir == SyncDirection.OneWay)
                        {
                            syncAgent.Direction = SyncDirectionOrder.DownloadAndUpload;
                        }
                        else
                        {
                            syncAgent.Direction = SyncDirectionOrder.Download;
                        }
                    }

                    // Checked after the block above, so TwoWay always ends as UploadAndDownload,
                    // even when the profile says Download. Any other combination keeps the
                    // orchestrator's own default direction.
                    if (syncDir == SyncDirection.TwoWay)
                    {
                        syncAgent.Direction = SyncDirectionOrder.UploadAndDownload;
                    }

                    DebugWriter.WriteLine("filesync", "Going to syncAgent.Synchronize()");
                    try
                    {
                        syncAgent.SessionProgress += new EventHandler<SyncStagedProgressEventArgs>(syncAgent_SessionProgress);
                        syncAgent.StateChanged += new EventHandler<SyncOrchestratorStateChangedEventArgs>(syncAgent_StateChanged);

                        // Below stats are a merge of local/remote (the last ones to complete).
                        syncStats = syncAgent.Synchronize();
                        // Move skipped change list from remote to local for better display.
                        SkippedFilesHandler.ConvertRemoteSkippedChangesIntoLocal(remoteProvider.InstanceState, syncParams, folderToSync, ref _remoteSkippedChangeList, _skippedChangeList, localFolderPath, remoteFolderPath);
                        // Runs after the remote skipped changes are folded into the local list,
                        // and only when Synchronize returned without throwing.
                        UpdateSessionStatistics(localProvider, remoteProvider);
                    }
                    finally
                    {
                        // Detached in finally so that a failed Synchronize cannot leave the
                        // orchestrator holding a reference to this controller.
                        syncAgent.SessionProgress -= syncAgent_SessionProgress;
                        syncAgent.StateChanged -= syncAgent_StateChanged;
                    }

                    DebugWriter.WriteLine("filesync", "Completed syncAgent.Synchronize()");
                }
                catch (Exception exc)
                {
                    ConsoleWriter.WriteLine(exc);
                    // The exception is logged through the "Log Policy" policy and then rethrown
                    // with its stack intact. When this happens no change list is saved.
                    ExceptionPolicy.HandleException(exc, "Log Policy");
                    throw;
                }

                // Save all the sync information at once in the interest of performance.
                if (SyncEnumeration.ProviderLoggingEvent.Applied)
                {
                    //For statistics
                    var appliedStat = new FileSyncStatusInfo();
                    appliedStat.ChangeData = "Upload Changes Applied = " + syncStats.UploadChangesApplied.ToString() + " Upload Changes Failed = " + syncStats.UploadChangesFailed.ToString();
                    appliedStat.ChangeType = " Total upload changes = " + syncStats.UploadChangesTotal;
                    appliedStat.EWSServerName = ServiceConfiguration.GetHostName();
                    this._appliedChangeList.Add(appliedStat);

                    var appliedStat2 = new FileSyncStatusInfo();
                    appliedStat2.ChangeData = "Download Changes Applied = " + syncStats.DownloadChangesApplied + " Download Changes Failed = " + syncStats.DownloadChangesFailed.ToString();
                    appliedStat2.ChangeType = " Total download changes = " + syncStats.DownloadChangesTotal;
                    appliedStat2.EWSServerName = ServiceConfiguration.GetHostName();
                    this._appliedChangeList.Add(appliedStat2);

                    _appliedChangeList.Save(_profile.SyncID);
                    DebugWriter.WriteLine("filesync", string.Format("Saved SyncID={0} for _appliedChangeList.", _profile.SyncID));
                }
                // Unlike the other branches, this one also checks the list and _profile for null
                // before saving.
                if (SyncEnumeration.ProviderLoggingEvent.Skipped && _skippedChangeList != null && _skippedChangeList.Count > 0 && _profile != null)
                {
                    _skippedChangeList.Save(_profile.SyncID);
                    DebugWriter.WriteLine("filesync", string.Format("Saved SyncID={0} for _skippedChangeList.", _profile.SyncID));
                }
                // Empty lists are not saved. The Applied list always gets the two summary entries,
                // so it is saved whenever Applied logging is enabled.
                if (SyncEnumeration.ProviderLoggingEvent.Applying && _applyingChangeList.Count > 0)
                {
                    _applyingChangeList.Save(_profile.SyncID);
                    DebugWriter.WriteLine("filesync", string.Format("Saved SyncID={0} for _applyingChangeList.", _profile.SyncID));
                }
                if (SyncEnumeration.ProviderLoggingEvent.Detected && _detectedChangeList.Count > 0)
                {
                    _detectedChangeList.Save(_profile.SyncID);
                    DebugWriter.WriteLine("filesync", string.Format("Saved SyncID={0} for _detectedChangeList.", _profile.SyncID));
                }
                if (SyncEnumeration.ProviderLoggingEvent.Detecting && _detectingChangeList.Count > 0)
                {
                    _detectingChangeList.Save(_profile.SyncID);
                    DebugWriter.WriteLine("filesync", string.Format("Saved SyncID={0} for _detectingChangeList.", _profile.SyncID));
                }

                if (syncStats != null)
                {
                    DebugWriter.WriteLine("remfilesync", string.Format("The statistics are: {0}.", StateExtractor.GetPropertyValues(syncStats)));
                }
                else
                {
                    DebugWriter.WriteLine("remfilesync", "The statistics object is NULL.");
                }

                return syncStats;
            }
            finally
            {
                // Runs whether or not the sync throws, so handlers from a failed run never stay
                // attached to the providers.
                this.RemoveProviderEventHandlers(localProvider, remoteProvider);

                if (localProvider != null && localProvider.DestinationCallbacks != null)
                {
                    // Removal with a new delegate instance still works because delegates compare
                    // equal when their target and method match. This undoes the subscriptions made
                    // at the start, so a provider reused on a later run does not call this
                    // controller twice.
                    localProvider.DestinationCallbacks.ItemConflicting -= new EventHandler<ItemConflictingEventArgs>(OnItemConflicting);
                }
                if (remoteProvider != null && remoteProvider.DestinationCallbacks != null)
                {
                    remoteProvider.DestinationCallbacks.ItemConflicting -= new EventHandler<ItemConflictingEventArgs>(OnItemConflicting);
                }
            }
        }

        #endregion

        /// <summary>
        /// Local and remote session statistics are stored under different status codes, so the two
        /// sides stay apart in the saved status entries. A side with null or empty statistics saves
        /// nothing.
        /// </summary>
        private void UpdateSessionStatistics(HashModeInitiatingServerLocalFileSyncProvider localProvider, HashModeInitiatingServerRemoteFileSyncProvider remoteProvider)
        {
            string resultMessage = null;
            if (localProvider.SessionStatistics != null && localProvider.SessionStatistics.Count > 0)
            {
                this._localSessionStatistics.AddRange(localProvider.SessionStatistics);
                resultMessage = CreateStatisticsMessage(localProvider.SessionStatistics);
                if (!string.IsNullOrEmpty(resultMessage))
                {
                    SyncStatusInfoList.SaveSyncInformation(this._profile, SyncStatusCode.DownloadCommunityStatistics_Success, this._profile.RequestState.StatusInfo, StatusType.Success, resultMessage, "");
                }
            }
            if (remoteProvider.SessionStatistics != null && remoteProvider.SessionStatistics.Count > 0)
            {
                this._remoteSessionStatistics.AddRange(remoteProvider.SessionStatistics);
                resultMessage = CreateStatisticsMessage(remoteProvider.SessionStatistics);
                if (!string.IsNullOrEmpty(resultMessage))
                {
                    SyncStatusInfoList.SaveSyncInformation(this._profile, SyncStatusCode.DownloadHashModeStatistics_Success, this._profile.RequestState.StatusInfo, StatusType.Success, resultMessage, "");
                }
            }
        }

        /// <summary>
        /// Builds a summary of the session statistics
        /// - shows the totals in the format "Total Changes Applied: 3, Total Changes Failed: 0"
        /// </summary>
        /// <param name="statisticsList"></param>
        /// <returns></returns>
        static string CreateStatisticsMessage(List<SyncSessionStatistics> statisticsList)
        {
            StringBuilder sb = new StringBuilder();
            // The totals are uint. Each result adds its applied and failed counts. For example,
            // sessions of (3 applied, 0 failed) and (2 applied, 1 failed) give "Total Changes
            // Applied: 5, Total Changes Failed: 1". The sums are unchecked, so a total past
            // uint.MaxValue wraps around.
            uint appliedCount = 0;
            uint failedCount = 0;
            foreach (SyncSessionStatistics result in statisticsList)
            {
                appliedCount = appliedCount + result.ChangesApplied;
                failedCount = failedCount + result.ChangesFailed;
            }
            sb.AppendFormat("Total Changes Applied: {0}, Total Changes Failed: {1}", appliedCount, failedCount);
            return sb.ToString();
        }

        void syncAgent_StateChanged(object sender, SyncOrchestratorStateChangedEventArgs e)
        {
            DebugWriter.WriteLine("filesync", string.Format("Old State: {0}, New State: {1}", e.OldState, e.NewState));
            RaiseSessionProgressEvent(null, e);
        }

        void syncAgent_SessionProgress(object sender, SyncStagedProgressEventArgs e)
        {
            DebugWriter.WriteLine("filesync", string.Format("[Provider={0}, Stage={1}, Completed={2}, Total={3}], ",e.ReportingProvider, e.Stage, e.CompletedWork, e.TotalWork), 4);

            // These counters are set, not added to, so they show only the latest progress event.
            // Events from either provider write the same pair of counters.
            JallavikWinServicePerfCounters.Default.SetInitiatingServerLocalFileSyncCompletedWork(e.CompletedWork);
            JallavikWinServicePerfCounters.Default.SetInitiatingServerLocalFileSyncTotalWork(e.TotalWork);
            RaiseSessionProgressEvent(e, null);
        }

        #region private methods

        /// <summary>
        /// Sets the provider event handlers to be called when any change is detected, applied or skipped.
        /// </summary>
        /// <param name="localProvider"></param>
        /// <param name="remoteProvider"></param>
        void CreateProviderEventHandlers(HashModeInitiatingServerLocalFileSyncProvider localProvider, HashModeInitiatingServerRemoteFileSyncProvider remoteProvider)
        {
            // A handler is attached only when its logging flag is on. The same flags decide
            // removal, so they must not change during a run.
            if (SyncEnumeration.ProviderLoggingEvent.Applied)
            {
                localProvider.Provider.AppliedChange += new System.EventHandler<Microsoft.Synchronization.Files.Extended.AppliedChangeEventArgs>(OnLocalAppliedChange);
            }
            if (SyncEnumeration.ProviderLoggingEvent.Applying)
            {
                localProvider.Provider.ApplyingChange += new System.EventHandler<Microsoft.Synchronization.Files.Extended.ApplyingChangeEventArgs>(OnLocalApplyingChange);
            }
            if (SyncEnumeration.ProviderLoggingEvent.Detected)
            {
                localProvider.Provider.DetectedChanges += new System.EventHandler<Microsoft.Synchronization.Files.Extended.DetectedChangesEventArgs>(OnLocalDetectedChanges);
            }
            if (SyncEnumeration.ProviderLoggingEvent.Detecting)
            {
                localProvider.Provider.DetectingChanges += new System.EventHandler<Microsoft.Synchronization.Files.Extended.DetectingChangesEventArgs>(OnLocalDetectingChanges);
            }
            if (SyncEnumeration.ProviderLoggingEvent.Skipped)
            {
                localProvider.Provider.SkippedChange += new System.EventHandler<Microsoft.Synchronization.Files.Extended.SkippedChangeEventArgs>(OnLocalSkippedChange);
            }

            // The upload-skip event is subscribed whatever the logging flags are. Remote upload
            // skips are therefore always recorded.
            remoteProvider.InstanceState.UploadSkipEvent += FileSyncRemoteProvider_UploadSkipEvent;
        }

        void RemoveProviderEventHandlers(HashModeInitiatingServerLocalFileSyncProvider localProvider, HashModeInitiatingServerRemoteFileSyncProvider remoteProvider)
        {
            // The remote unsubscribe sits inside the local-provider null check. It is removed only
            // when the local provider and its inner provider exist.
            if (localProvider != null && localProvider.Provider != null)
            {
                if (SyncEnumeration.ProviderLoggingEvent.Applied)
                {
                    localProvider.Provider.AppliedChange -= new System.EventHandler<Microsoft.Synchronization.Files.Extended.AppliedChangeEventArgs>(OnLocalAppliedChange);
                }
                if (SyncEnumeration.ProviderLoggingEvent.Applying)
                {
                    localProvider.Provider.ApplyingChange -= new System.EventHandler<Microsoft.Synchronization.Files.Extended.ApplyingChangeEventArgs>(OnLocalApplyingChange);
                }
                if (SyncEnumeration.ProviderLoggingEvent.Detected)
                {
                    localProvider.Provider.DetectedChanges -= new System.EventHandler<Microsoft.Synchronization.Files.Extended.DetectedChangesEventArgs>(OnLocalDetectedChanges);
                }
                if (SyncEnumeration.ProviderLoggingEvent.Detecting)
                {
                    localProvider.Provider.DetectingChanges -= new System.EventHandler<Microsoft.Synchronization.Files.Extended.DetectingChangesEventArgs>(OnLocalDetectingChanges);
                }
                if (SyncEnumeration.ProviderLoggingEvent.Skipped)
                {
                    localProvider.Provider.SkippedChange -= new System.EventHandler<Microsoft.Synchronization.Files.Extended.SkippedChangeEventArgs>(OnLocalSkippedChange);
                }

                remoteProvider.InstanceState.UploadSkipEvent -= FileSyncRemoteProvider_UploadSkipEvent;
            }
        }

        void OnLocalDetectingChanges(object sender, Microsoft.Synchronization.Files.Extended.DetectingChangesEventArgs e)
        {
            JallavikWinServicePerfCounters.Default.IncrementInitiatingServerLocalFileSyncDetectingChangeCounter();
            try
            {
                string rootFilePath = ((Microsoft.Synchronization.Files.Extended.FileSyncProvider)sender).RootDirectoryPath;
                // Each directory being scanned adds one entry, so a deep tree gives one entry per
                // directory.
                var logMsg = new FileSyncStatusInfo
                {
                    ChangeData = "Detecting path=" + e.DirectoryPath,
                    EWSServerName = ServiceConfiguration.GetHostName(),
                };
                this._detectingChangeList.Add(logMsg);
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
        }

        void OnLocalDetectedChanges(object sender, Microsoft.Synchronization.Files.Extended.DetectedChangesEventArgs e)
        {
            JallavikWinServicePerfCounters.Default.IncrementInitiatingServerLocalFileSyncDetectedChangeCounter();
            try
            {
                string rootFilePath = ((Microsoft.Synchronization.Files.Extended.FileSyncProvider)sender).RootDirectoryPath;
                var logMsg = new FileSyncStatusInfo
                {
                    ChangeData = "Total directories scanned for path " + rootFilePath + " " + e.TotalDirectoriesFound.ToString() + "Total files scanned " + e.TotalFilesFound.ToString(),
                    ChangeType = " Total scanned = " + (e.TotalDirectoriesFound + e.TotalFilesFound).ToString(),
                    EWSServerName = ServiceConfiguration.GetHostName(),
                };
                this._detectingChangeList.Add(logMsg);
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, "Log Policy");
                throw;
            }
        }

        void OnLocalApplyingChange(object sender, Microsoft.Synchronization.Files.Extended.ApplyingChangeEventArgs e)
        {
            JallavikWinServicePerfCounters.Default.IncrementInitiatingServerLocalFileSyncApplyingChangeCounter();
            // A change type not listed below leaves the entry's data empty, but the entry is still
            // added.
            string changeData = string.Empty;
            switch (e.ChangeType)
            {
                case Microsoft.Synchronization.Files.Extended.ChangeType.Delete:

                    // Delete and Overwrite describe the existing file, so they use
                    // CurrentFileData. New has only NewFileData.
                    changeData = string.Format("{0}:{1}", e.CurrentFileData.RelativePath, "Delete");
                    break;
                case Microsoft.Synchronization.Files.Extended.ChangeType.Overwrite:

                    changeData = string.Format("{0}:{1}", e.CurrentFileData.RelativePath, "Overwrite");
                    break;
                case Microsoft.Synchronization.Files.Extended.ChangeType.Rename:

                    // A rename is logged as "old as new:Rename". For example "a.txt as
                    // b.txt:Rename".
                    changeData = string.Format("{0}:{1}", e.CurrentFileData.RelativePath + " as " + e.NewFileData.RelativePath, "Rename");
                    break;
                case Microsoft.Synchronization.Files.Extended.ChangeType.New:

                    changeData = string.Format("{0}:{1}", e.NewFileData.RelativePath, "New");
                    break;
            }

            var logMsg = new FileSyncStatusInfo
            {
                ChangeData = changeData,
                EWSServerName = ServiceConfiguration.GetHostName(),
            };
            this._detectingChangeList.Add(logMsg);
        }

        void OnLocalAppliedChange(object sender, Microsoft.Synchronization.Files.Extended.AppliedChangeEventArgs args)
        {
            JallavikWinServicePerfCounters.Default.IncrementInitiatingServerLocalFileSyncAppliedChangeCounter();
            string rootPath = ((Microsoft.Synchronization.Files.Extended.FileSyncProvider)sender).RootDirectoryPath;

            // Permissions are fixed only for changes that leave a file or folder at NewFilePath.
            // Deletes leave nothing behind to fix.
            switch (args.ChangeType)
            {
                case Microsoft.Synchronization.Files.Extended.ChangeType.New:
                case Microsoft.Synchronization.Files.Extended.ChangeType.Overwrite:
                case Microsoft.Synchronization.Files.Extended.ChangeType.Rename:
                    // NewFilePath is relative to the provider root. Folders get security copied
                    // from the root. Files get their permissions changed relative to the root.
                    if (Directory.Exists(Path.Combine(rootPath, args.NewFilePath)))
                    {
                        FileSyncUtils.CopyDirectorySecurity(Path.Combine(rootPath, args.NewFilePath), rootPath);
                    }
                    else
                    {
                        FileSyncUtils.ChangePermissions(Path.Combine(rootPath, args.NewFilePath), rootPath);
                    }
                    break;
                default:
                    break;
            }

            FileSyncStatusInfo logMsg = null;
            // The entry prefers the new path and falls back to the old one. For example, a delete
            // may carry only OldFilePath. If both paths are null, nothing is logged.
            if (args.NewFilePath != null)
            {
                logMsg = new FileSyncStatusInfo
                {
                    ChangeData = Path.Combine(rootPath, args.NewFilePath),
                    ChangeType = args.ChangeType.ToString(),
                    EWSServerName = ServiceConfiguration.GetHostName(),
                };
            }
            else if (args.OldFilePath != null)
            {
                logMsg = new FileSyncStatusInfo
                {
                    ChangeData = Path.Combine(rootPath, args.OldFilePath),
                    ChangeType = args.ChangeType.ToString(),
                    EWSServerName = ServiceConfiguration.GetHostName(),
                };
            }

            if (logMsg != null)
            {
                this._applyingChangeList.Add(logMsg);
            }
        }

        void OnLocalSkippedChange(object sender, Microsoft.Synchronization.Files.Extended.SkippedChangeEventArgs args)
        {
            JallavikWinServicePerfCounters.Default.IncrementInitiatingServerLocalFileSyncSkippedChangeCounter();

            string logMessage = string.Format("OnLocalSkippedChange: [{0}, {1}, {2}, {3}]", args.ChangeType, ReadSafe.GetString(args.CurrentFilePath), ReadSafe.GetString(args.NewFilePath), args.SkipReason);

            DebugWriter.WriteUnformattedLine(WriterCategories.Join(new[] { "warning", "filesync" }), logMessage);

            FileSyncStatusInfo logMsg = new FileSyncStatusInfo
            {
                EWSServerName = ServiceConfiguration.GetHostName()
            };
            
            // The entry keeps both the current and the new path, plus the translated skip reason,
            // so the change can be retried later.
            logMsg.ChangeData = "Skipped file change " + args.NewFilePath + " because " + args.SkipReason.ToString();
            logMsg.ChangeType = args.ChangeType.ToString();
            logMsg.CurrentFilePath = args.CurrentFilePath;
            logMsg.Exception = args.Exception;
            logMsg.NewFilePath = args.NewFilePath;
            logMsg.SkipReason = FileSyncTranslator.TranslateHashMode(args.SkipReason);

            // Paths are adjusted for retry before the entry is added, so the saved skipped list
            // holds the adjusted paths.
            FileSyncStatusInfoHelper.FixPathsForSyncRetry(logMsg);

            this._skippedChangeList.Add(logMsg);

            // The skip is always logged. The console gets an extra line only when an exception
            // came with it.
            if (args.Exception != null)
            {
                ConsoleWriter.WriteLine(new InternalFileSyncException(string.Format("{0}. {1}", logMessage, args.Exception)));
            }
        }

        /// <summary>
        /// A remote upload skip is recorded in the same form as a local skip. It is marked as an
        /// Overwrite skipped with ForceError, and has no new path.
        /// </summary>
        void FileSyncRemoteProvider_UploadSkipEvent(string targetFile, Exception skipException)
        {
            string logMessage = string.Format("UploadSkipEvent: [{0}]", ReadSafe.GetString(targetFile));

            DebugWriter.WriteUnformattedLine(WriterCategories.Join(new[] { "warning", "filesync" }), logMessage);

            var logMsg = new FileSyncStatusInfo
            {
                EWSServerName = ServiceConfiguration.GetHostName()
            };
            logMsg.ChangeData = "Skipped file change for " + targetFile + " because " + Microsoft.Synchronization.Files.Extended.SkipReason.ForceError.ToString();
            logMsg.ChangeType = Microsoft.Synchronization.Files.Extended.ChangeType.Overwrite.ToString();
            logMsg.CurrentFilePath = targetFile;
            logMsg.Exception = skipException;
            logMsg.NewFilePath = null;
            logMsg.SkipReason = FileSyncTranslator.TranslateHashMode(Microsoft.Synchronization.Files.Extended.SkipReason.ForceError);

            FileSyncStatusInfoHelper.FixPathsForSyncRetry(logMsg);

            this._skippedChangeList.Add(logMsg);

            if (skipException != null)
            {
                ConsoleWriter.WriteLine(new InternalFileSyncException(string.Format("{0}. {1}", logMessage, skipException)));
            }
        }

        
        /// <summary>
        /// Called for every conflict on either side, because both providers use the
        /// ApplicationDefined policy. It reads _profile, so it must only fire after _profile is
        /// set, which Synchronize does before the orchestrator starts.
        /// </summary>
        void OnItemConflicting(object sender, ItemConflictingEventArgs args)
        {
            JallavikWinServicePerfCounters.Default.IncrementInitiatingServerFileSyncItemConflictCounter();

            DebugWriter.WriteUnformattedLine("filesync", ItemChangeFormatter.HashModeFormat("OnItemConflicting()", args));

            // Set the conflict resolution to the default.
            // Note: This is an aggressive algorithm that will attempt to resolve interrogation failures by losing data from remote folders.
            // http://blogs.msdn.com/b/syncfx/archive/2012/11/20/offline-data-corruption-and-the-missing-folder-a-strange-scenario-while-doing-offline-sharing.aspx
            // BlindOperationNoSkipOverwriteOnHashCollision appears to be necessary to resolve all partial sync blocks.
            if (_profile.ConflictResolutionPolicy == ConflictResolution.Force)
            {
                args.SetResolutionAction(ConflictResolutionAction.BlindOperationNoSkipOverwriteOnHashCollision);
            }
            else
            {
                args.SetResolutionAction(ConflictResolutionAction.BlindOperation);
            }

            DebugWriter.WriteLine("filesync", string.Format("Will use conflict resolution policy: {0}", _profile.ConflictResolutionPolicy));
        }

        #endregion
    }
}
