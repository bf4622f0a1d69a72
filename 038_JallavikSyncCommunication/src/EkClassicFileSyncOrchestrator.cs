/*
 * Runs one classic folder synchronization from the initiating server against a remote peer.
 * InternalSynchronize checks the paths, configures the profile, and may compare the folders first
 * so it can skip syncing when nothing differs. ExecuteActualFileSync then builds the scope filter
 * and asks notification strategies whether to cancel. It creates the local and remote providers,
 * wires remote-call delegates into them, initializes them and calls the controller. The profile is
 * kept in a field for the progress handler, and its scope filter is snapshotted and restored on
 * every exit. Cleanup disposes the providers, saves hash storage under a lock, queues temp-file
 * deletes and raises the completion notification.
 */
namespace Jallavik.Sync.Communication
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Threading;
    using System.Threading.Tasks;

    using Jallavik.Cms.Extensibility;
    using Jallavik.FileSync.Common;
    using Jallavik.FileSync.Framework;
    using Jallavik.Sync.Framework;

    using Microsoft.Synchronization;
    using Microsoft.Synchronization.Files;

    /// <summary>
    /// Initiating Server.
    /// </summary>
    public class EkClassicFileSyncOrchestrator : BaseEkFileSyncOrchestrator
    {
        /// <summary>
        /// Returns a FileSyncResult filled from the controller. The early exits for blank paths and
        /// for no detected changes still call result.Update, so callers always get a populated
        /// result. Any exception is logged with the call arguments and rethrown.
        /// </summary>
        protected override FileSyncResult InternalSynchronize(
            string localFolderPath, 
            string remoteFolderPath,
            ISyncProfileActions profileActions,
            FolderToSync folderToSync, List<ContentDependencyLink> dependencyLinks)
        {
            DebugWriter.WriteLine("filesync", 2, 29);
            // The progress handler receives only event args, so it reads the profile from this
            // field to record status against the right request.
            this._syncProfileActions = profileActions;
            Jallavik.FileSync.Framework.FileSyncResult result = new Jallavik.FileSync.Framework.FileSyncResult();
            // Snapshot of the profile's scope filter. The finally block writes it back on success,
            // early return or exception, so filter edits made during this run do not stay on the
            // profile.
            Jallavik.FileSync.Common.EkFileSyncScopeFilter origScopeFilter = StoreOriginalFilterValues(profileActions.ScopeFilter);
            Jallavik.FileSync.Framework.ClassicInitiatingServerFileSyncController fileSyncController =
                new Jallavik.FileSync.Framework.ClassicInitiatingServerFileSyncController();
            // Paired with the removal in finally, so the controller keeps no handler pointing at
            // this orchestrator after the run. Removing via a new delegate instance works because
            // delegates compare equal by target and method.
            fileSyncController.SessionProgressEvent += new Action<SyncStagedProgressEventArgs, SyncOrchestratorStateChangedEventArgs>(fileSyncController_SessionProgressEvent);
            try
            {
                // Set for the duration of the call. The finally block resets it on every exit
                // path, including exceptions.
                ServiceSyncStatus.ExecutingMakeSyncClientCall = true;
                // Whitespace-only paths count as empty here and nothing is synced. A null path
                // throws on Trim, is logged by the catch below and rethrown.
                if (string.IsNullOrEmpty(localFolderPath.Trim()) || string.IsNullOrEmpty(remoteFolderPath.Trim()))
                {
                    result.Update(fileSyncController);
                    return result;
                }
                else
                {
                    // Stays null when dependency links are supplied. ExecuteActualFileSync and the
                    // final cleanup then receive null.
                    DetectChangesHelper.ChangeResponse changeDetectionResponse = null;
                    ConfigureSyncParameters(profileActions, folderToSync);
                    // With dependency links, folder change detection is skipped and the sync
                    // always goes ahead with parameters set for those links.
                    if (dependencyLinks != null)
                    {
                        ConfigureParamsForContentDependencies(profileActions, dependencyLinks, folderToSync);
                    }
                    else
                    {
                        // A null response means no comparison result was obtained, and the sync
                        // proceeds anyway.
                        changeDetectionResponse = GetChangeDetectionResponse(localFolderPath, remoteFolderPath, profileActions);
                        if (changeDetectionResponse != null)
                        {
                            // A null or empty IncludedFiles list means the folders match. Cleanup
                            // must run here because the cleanup in ExecuteActualFileSync's finally
                            // is never reached on this path.
                            if (changeDetectionResponse.IncludedFiles == null || changeDetectionResponse.IncludedFiles.Count < 1)
                            {
                                DebugWriter.WriteLine("esync", "No need to sync as there are no changes between the 2 folders.", 1, 58);

                                FileSyncChangeDetectionHelper.CleanupAfterSynchronize(profileActions, changeDetectionResponse);

                                result.Update(fileSyncController);
                                return result;
                            }
                        }
                    }

                    // Runs after both branches and just before the real sync. Its changes to the
                    // filter are undone by the restore in finally.
                    RemoveInvalidScopeFilterValues(profileActions);

                    // The change response is passed on so FinalizeAfterFileSyncCompletion can
                    // clean it up after the sync.
                    return this.ExecuteActualFileSync(localFolderPath, remoteFolderPath, profileActions, folderToSync, result, fileSyncController, changeDetectionResponse);
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, @"c:\Git\v920\CMS\CoreService\Jallavik.Sync.Communication\FileSync\Orchestrator\EkClassicFileSyncOrchestrator.cs", 77, localFolderPath, remoteFolderPath, profileActions, folderToSync, dependencyLinks);
                // A bare throw keeps the original stack trace for callers.
                throw;
            }
            finally
            {
                RestoreOriginalFilterValues(origScopeFilter, profileActions.ScopeFilter);
                if(fileSyncController != null)
                {
                    fileSyncController.SessionProgressEvent -= new Action<SyncStagedProgressEventArgs, SyncOrchestratorStateChangedEventArgs>(fileSyncController_SessionProgressEvent);
                }
                ServiceSyncStatus.ExecutingMakeSyncClientCall = false;
            }
        }

        /// <summary>
        /// Builds closures that call the remote site communication service and gives both providers
        /// the same set. The ExplicitDetectChanges flag picks the mode: hash-code exchange or
        /// file-attribute exchange. The other mode's pair of delegates stays null, so providers see
        /// null for it.
        /// </summary>
        private void SetUpProviderDelegates(ClassicInitiatingServerLocalFileSyncProvider localProvider, ClassicInitiatingServerRemoteFileSyncProvider remoteProvider, ISyncProfileActions profileActions, FileSyncOptions options)
        {
            // Only the host part comes from the profile's RemoteServerName. The port and service
            // path are fixed.
            string wcfUrl = string.Format("http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", profileActions.RemoteServerName);

            Func<List<FileHashCode>, Jallavik.FileSync.Common.ActionResult<FileHashCode>> remoteHashCodeRetrieverFunction = null;
            Func<List<SyncedFileAttributes>, Jallavik.FileSync.Common.ActionResult<SyncedFileAttributes>> remoteFileAttributesRetrieverFunction = null;
            Action<List<string>, List<FileHashCode>, List<string>> setHashCodesForRemoteFilesAction = null;
            Action<List<string>, List<SyncedFileAttributes>, List<string>> setFileAttributesForRemoteFilesAction = null;
            Func<string, ActionResultBoolean> isRemotePathFolder = null;
            Func<BaseFileDataRetriever, System.IO.Stream> getRemoteFileStream = null;

            // Bit test on the flags enum. ConfigureFileSyncOptions adds ExplicitDetectChanges
            // whenever hash mode is enabled, so this branch follows that setting.
            if ((options & FileSyncOptions.ExplicitDetectChanges) != 0)
            {
                //use hash exchange
                remoteHashCodeRetrieverFunction = (hashCodes) => RemotePeerCallHelper.GetResultFromRemoteSiteCommService<Jallavik.FileSync.Common.ActionResult<FileHashCode>>("GetHashCodesForFileSync", new object[] { hashCodes }, wcfUrl);
                // The service's boolean result is discarded. Callers of this action get no
                // indication of success.
                setHashCodesForRemoteFilesAction = (tempFileFullNames, hashCodes, realFullFileNames) =>
                {
                    RemotePeerCallHelper.GetResultFromRemoteSiteCommService<Jallavik.FileSync.Common.ActionResultBoolean>("SetHashCodesForRemoteFiles", new object[] { tempFileFullNames, hashCodes, realFullFileNames }, wcfUrl);
                };
            }
            else
            {
                //use file attribute exchange
                remoteFileAttributesRetrieverFunction = (fileAttributes) => RemotePeerCallHelper.GetResultFromRemoteSiteCommService<Jallavik.FileSync.Common.ActionResult<SyncedFileAttributes>>("GetFileAttributesForFileSync", new object[] { fileAttributes }, wcfUrl);
                setFileAttributesForRemoteFilesAction = (tempFileFullNames, fileAttributes, realFullFileNames) =>
                {
                    RemotePeerCallHelper.GetResultFromRemoteSiteCommService<Jallavik.FileSync.Common.ActionResultBoolean>("SetFileAttributesForRemoteFilesAction", new object[] { tempFileFullNames, fileAttributes, realFullFileNames }, wcfUrl);
                };
            }

            // Assigned in both modes, so folder checks on the remote path are always available to
            // the providers.
            isRemotePathFolder = (fullPath) => RemotePeerCallHelper.GetResultFromRemoteSiteCommService<Jallavik.FileSync.Common.ActionResultBoolean>("IsRemotePathFolder", new object[] { fullPath }, wcfUrl);

            // Read into a local before the lambda, so the closure uses the RemoteUrl value at
            // setup time rather than reading the property on each download.
            string localProfileRemoteUrl = profileActions.RemoteUrl;
            // Each download first fetches the file stream, then fetches hash codes for the paths
            // the downloader recorded and stores them locally. Only then is the stream returned.
            getRemoteFileStream = (dataRetriever) =>
            {
                RemoteFileStreamDownloader fileDownloader = new RemoteFileStreamDownloader();
                System.IO.Stream localReplicaFileStream = fileDownloader.GetStreamFromRemote(dataRetriever, localProfileRemoteUrl);

                RemoteFileHashDownloader hashDownloader = new RemoteFileHashDownloader();
                hashDownloader.GetHashCodesFromRemoteAndSetItLocally(fileDownloader.RemoteFilePathToLocalPathLookUp, remoteHashCodeRetrieverFunction, profileActions);

                return localReplicaFileStream;
            };

            // Both providers share the retrievers, profile and folder check. Only the remote
            // provider receives the set actions that push hash codes or attributes to the remote
            // side.
            localProvider.InstanceState.RemoteHashCodeRetrieverFunction = remoteHashCodeRetrieverFunction;
            localProvider.InstanceState.RemoteFileAttributesRetrieverFunction = remoteFileAttributesRetrieverFunction;
            localProvider.InstanceState.Profile = profileActions;
            localProvider.InstanceState.IsRemotePathFolder = isRemotePathFolder;
            localProvider.GetRemoteFileStream = getRemoteFileStream;

            remoteProvider.InstanceState.RemoteHashCodeRetrieverFunction = remoteHashCodeRetrieverFunction;
            remoteProvider.InstanceState.RemoteFileAttributesRetrieverFunction = remoteFileAttributesRetrieverFunction;
            remoteProvider.InstanceState.SetHashCodesForRemoteFilesAction = setHashCodesForRemoteFilesAction;
            remoteProvider.InstanceState.SetFileAttributesForRemoteFilesAction = setFileAttributesForRemoteFilesAction;
            remoteProvider.InstanceState.Profile = profileActions;
            remoteProvider.InstanceState.IsRemotePathFolder = isRemotePathFolder;
            remoteProvider.GetRemoteFileStream = getRemoteFileStream;
        }

        /// <summary>
        /// Creates the filter and strategy parameter, then sets up, initializes and runs the
        /// providers. A strategy cancellation returns before the try, so finalization and the
        /// completion notification are skipped. Once inside the try, errors notify strategies and
        /// are rethrown, and the finally always finalizes.
        /// </summary>
        private FileSyncResult ExecuteActualFileSync(string localFolderPath, string remoteFolderPath, ISyncProfileActions profileActions, FolderToSync folderToSync,
            FileSyncResult result, ClassicInitiatingServerFileSyncController fileSyncController, DetectChangesHelper.ChangeResponse changeDetectionResponse)
        {
            // Built from the profile's filter lists after RemoveInvalidScopeFilterValues has run,
            // so invalid values are already gone.
            FileSyncScopeFilter scopeFilter = new FileSyncScopeFilter(
                profileActions.ScopeFilter.FileNameExcludes,
                profileActions.ScopeFilter.SubdirectoryExcludes,
                0,
                profileActions.ScopeFilter.FileNameIncludes
                );
            LogSyncScopeFilter(profileActions.ScopeFilter, localFolderPath, remoteFolderPath, folderToSync, profileActions.SourceServerName, profileActions.RemoteServerName);

            // The same parameter object goes to the start, error and completion notifications, so
            // strategies see one consistent description of the run.
            ClassicFolderSyncNotificationStrategyParam strategyParam = new ClassicFolderSyncNotificationStrategyParam
            {
                Filter = scopeFilter,
                FolderToSync = folderToSync,
                LocalFolderPath = localFolderPath,
                Profile = profileActions,
                RemoteFolderPath = remoteFolderPath,
            };

            // On cancellation the result is returned as newly constructed, without being updated
            // from the controller.
            if (PreSyncStrategyCancelledSync(strategyParam))
            {
                //nothing to do if sync has been cancelled
                return result;
            }

            SyncDirection syncDirection = profileActions.SyncDirection;
            ClassicInitiatingServerLocalFileSyncProvider localProvider = null;
            ClassicInitiatingServerRemoteFileSyncProvider remoteProvider = null;

            try
            {
                // The replica id is read from an id file. That file's name is derived from both
                // folder paths and the profile, and its folder is chosen from the local path type.
                Guid replicaId = Guid.Empty;
                replicaId = FileSyncUtils.GetReplicaId(
                    Path.Combine(
                    FileSyncUtils.GetPathTypeFromFolderPath(localFolderPath, profileActions, folderToSync),
                    KnowledgeFileHelper.GetIdFileName(localFolderPath, remoteFolderPath, profileActions)));

                // Must be computed before SetUp and SetUpProviderDelegates, because both depend on
                // these flags.
                FileSyncOptions options = ConfigureFileSyncOptions(profileActions);

                // We will use ClassicInitiatingServerLocalFileSyncProvider as the local provider:
                localProvider = new ClassicInitiatingServerLocalFileSyncProvider();
                // Set up the local provider:
                localProvider.SetUp(
                    replicaId,
                    localFolderPath,
                    scopeFilter,
                    options,
                    profileActions,
                    folderToSync);

                // We will use ClassicInitiatingServerRemoteFileSyncProvider as the remote peer provider:
                remoteProvider = new Jallavik.FileSync.Framework.ClassicInitiatingServerRemoteFileSyncProvider(remoteFolderPath, profileActions, localProvider);

                // Wired after both providers exist and before Initialize, so initialization can
                // already use the remote-call delegates.
                SetUpProviderDelegates(localProvider, remoteProvider, profileActions, options);

                SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.ClassicFileSync_SetUpReplicaLocalComplete,
                    profileActions.RequestState.StatusInfo, StatusType.Information, String.Empty, String.Empty);

                SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.ClassicFileSync_SetUpReplicaRemoteComplete,
                    profileActions.RequestState.StatusInfo, StatusType.Information, String.Empty, String.Empty);


                // The two providers are initialized concurrently as separate tasks.
                TaskParallelizer.ExecuteInParallel(
                    () => localProvider.Initialize(),
                    () => remoteProvider.Initialize(options, folderToSync, localFolderPath, remoteFolderPath),
                    TaskCreationOptions.PreferFairness);

                // Runs after both providers are initialized and before the controller synchronizes
                // them.
                remoteProvider.RunLocalProviderDetectChangesTask();

                DebugWriter.WriteLine("filesync", "Going to fileSyncController.Synchronize()", 1, 232);

                SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.ClassicFileSync_CallSyncOrchestratorSync,
                    profileActions.RequestState.StatusInfo, StatusType.Information, String.Empty, String.Empty);


                // Call synchronization
                fileSyncController.Synchronize(localProvider, remoteProvider, profileActions, syncDirection, folderToSync, localFolderPath, remoteFolderPath);
                DebugWriter.WriteLine("filesync", "Completed fileSyncController.Synchronize()", 1, 235);
                // Must run before the finally block disposes the providers, because the preview is
                // read from them.
                PreviewChangeCollector.CollectClassicFileSyncPreviewChanges(profileActions, localProvider, remoteProvider);
                result.Update(fileSyncController);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, @"c:\Git\v920\CMS\CoreService\Jallavik.Sync.Communication\FileSync\Orchestrator\EkClassicFileSyncOrchestrator.cs", 244);
                // Strategies are told of the failure before rethrowing. The finally still runs
                // afterwards, so they also receive the completion notification.
                FolderSyncNotificationStrategyRouter.OnAfterFolderSyncRunErrorFromLocal(ex, strategyParam);
                throw;
            }
            finally
            {
                // Providers are passed by ref so they can be disposed and the caller's variables
                // set to null. Either may already be null if setup failed early.
                FinalizeAfterFileSyncCompletion(localFolderPath, remoteFolderPath, strategyParam, changeDetectionResponse,
                    profileActions, ref localProvider, ref remoteProvider);
            }

            return result;
        }

        /// <remarks>
        /// This function raises OnAfterFolderSyncRunStartFromLocal event of the Strategy Interface.
        /// If any of the strategy sets the SyncCommandEventArgs.Cancel as true, the sync gets cancelled, but the event handling completes.
        /// </remarks>
        /// <returns>True if eSync was cancelled.</returns>
        protected bool PreSyncStrategyCancelledSync(ClassicFolderSyncNotificationStrategyParam strategyParam)
        {
            // Each strategy may append its own args to this list while handling the start event.
            List<SyncCommandEventArgs> syncCommandEventArgsList = new List<SyncCommandEventArgs>();

            FolderSyncNotificationStrategyRouter.OnAfterFolderSyncRunStartFromLocal(strategyParam, syncCommandEventArgsList);

            if (syncCommandEventArgsList != null)
            {
                // The first entry with Cancel set wins, and entries without cancellation args are
                // ignored. For example, if three strategies respond and only the second cancels,
                // the second's args are picked and the method returns true.
                SyncCommandEventArgs argsWithCancel = syncCommandEventArgsList
                    .Where(p => p.SyncCancellationArgs != null && p.SyncCancellationArgs.Cancel)
                    .FirstOrDefault();

                if (argsWithCancel != null)
                {
                    DebugWriter.WriteLine("warning", string.Format("The esync request has been cancelled as the eSync Strategy '{0}' requested the same. Please try again later.", argsWithCancel.StrategyTypeRequestingCancellation.FullName), 1, 268);
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Starts from the translated base options. Both hash branches add ExplicitDetectChanges
        /// and record the same status code, differing only in the log text. Recycle flags are added
        /// unless permanent deletion is configured. With hash mode on and permanent delete off, the
        /// result is base | ExplicitDetectChanges | the three recycle flags.
        /// </summary>
        private static FileSyncOptions ConfigureFileSyncOptions(ISyncProfileActions profileActions)
        {
            FileSyncOptions options = FileSyncTranslator.TranslateClassic(SyncEnumeration.FileSyncOptions);
            if (Safe.List(profileActions.ScopeFilter.FileNameIncludes) && CommonConfig.EnableFileSyncHashMode())
            {
                DebugWriter.WriteLine("filesync", "File Hashes are used during synchronization [file name filter].", 1, 285);
                options = FileSyncOptions.ExplicitDetectChanges | options;
                SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.FileHashesUsedAsConfigured,
                    profileActions.RequestState.StatusInfo, StatusType.Information, String.Empty, String.Empty);
            }
            else if (CommonConfig.EnableFileSyncHashMode())
            {
                DebugWriter.WriteLine("filesync", "File Hashes are used during synchronization [as configured].", 1, 292);
                options = FileSyncOptions.ExplicitDetectChanges | options;
                SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.FileHashesUsedAsConfigured,
                    profileActions.RequestState.StatusInfo, StatusType.Information, String.Empty, String.Empty);
            }

            if (!CommonConfig.PermanentDeleteFileSyncLosers())
            {
                DebugWriter.WriteLine("filesync", "Files are recycled, and not permanently deleted.", 1, 299);
                options = options
                    | FileSyncOptions.RecycleConflictLoserFiles
                    | FileSyncOptions.RecycleDeletedFiles
                    | FileSyncOptions.RecycleOverwrittenFiles;

                SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.FileRecycleSyncProcessNotPermanent,
                    profileActions.RequestState.StatusInfo, StatusType.Information, String.Empty, String.Empty);
            }

            return options;
        }

        /// <summary>
        /// The steps are change-detection cleanup, provider disposal, hash storage save and queued
        /// temp deletes. The completion notification sits in finally, so strategies get it even if
        /// one of these steps throws.
        /// </summary>
        private static void FinalizeAfterFileSyncCompletion(
            string localFolderPath, 
            string remoteFolderPath,
            ClassicFolderSyncNotificationStrategyParam strategyParam,
            DetectChangesHelper.ChangeResponse changeDetectionResponse,
            ISyncProfileActions profileActions, 
            ref ClassicInitiatingServerLocalFileSyncProvider localProvider,
            ref ClassicInitiatingServerRemoteFileSyncProvider remoteProvider)
        {
            try
            {
                // strategyParam.Profile is the same profile passed in as profileActions by
                // ExecuteActualFileSync.
                FileSyncChangeDetectionHelper.CleanupAfterSynchronize(strategyParam.Profile, changeDetectionResponse);

                if (localProvider != null)
                {
                    localProvider.Dispose();
                    localProvider = null;
                }
                if (remoteProvider != null)
                {
                    remoteProvider.Dispose();
                    remoteProvider = null;
                }

                // This method is static, so the lock object is static too. The lock serializes
                // saves of the shared hash storage across concurrent runs.
                lock (_persistentFileHashStorageSaveSyncLock)
                {
                    PersistentFileHashStorage.Save();
                }
                // Deletes are started without waiting and at the lowest priority, so returning
                // from the sync is not delayed by them.
                WorkParallelizer.ExecuteWithoutWait(() => { TempFileHelper.RunQueuedFileDeletes(localFolderPath); }, ThreadPriority.Lowest);
            }
            finally
            {
                FolderSyncNotificationStrategyRouter.OnAfterFolderSyncRunCompleteFromLocal(strategyParam);
            }
        }

        /// <summary>
        /// A non-null stage event is recorded as a progress status such as
        /// "CompletedWork=40,TotalWork=100,Stage=…". Both arguments, null or not, are always
        /// forwarded to the local strategy handler.
        /// </summary>
        private void fileSyncController_SessionProgressEvent(SyncStagedProgressEventArgs e1, SyncOrchestratorStateChangedEventArgs e2)
        {
            if (e1 != null)
            {
                SyncStatusInfoList.SaveSyncInformation(_syncProfileActions, SyncStatusCode.ClassicFileSync_SessionProgress,
                _syncProfileActions.RequestState.StatusInfo, StatusType.Progress,
                String.Format("CompletedWork={0},TotalWork={1},Stage={2}", e1.CompletedWork, e1.TotalWork, e1.Stage),
                String.Empty);    
            }
            

            ESyncNotificationStrategyLocalHandler.OnLocalClassicFileSyncProgress(e1, e2, _syncProfileActions);
        }
    }
}
