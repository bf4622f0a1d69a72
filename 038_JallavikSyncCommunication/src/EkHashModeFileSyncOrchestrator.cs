/*
 * Runs one hash-mode file synchronization between a local folder and a folder on a remote site.
 * InternalSynchronize saves the profile's scope filter and returns early when either path is blank
 * or change detection finds no included files; otherwise it hands off to ExecuteActualFileSync.
 * That method lets notification strategies cancel the run, builds the local and remote providers,
 * wires them to remote service calls through SetUpProviderDelegates, initializes both and runs the
 * controller. The profile kept in _syncProfileActions is shared with the progress handler. Once
 * the providers are being built, cleanup, provider disposal and the hash store save happen in
 * FinalizeAfterFileSyncCompletion whether the sync succeeds or throws.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Jallavik.Cms.Extensibility;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Framework;
using Jallavik.Sync.Framework;

namespace Jallavik.Sync.Communication
{
    public class EkHashModeFileSyncOrchestrator : BaseEkFileSyncOrchestrator
    {
        /// <summary>
        /// Stores the profile, attaches the progress handler, then decides whether a sync is
        /// needed. Whatever path is taken, the finally block restores the saved filter values,
        /// detaches the handler and clears the client-call flag.
        /// </summary>
        protected override FileSyncResult InternalSynchronize(string localFolderPath, string remoteFolderPath, ISyncProfileActions profileActions, FolderToSync folderToSync, List<ContentDependencyLink> dependencyLinks)
        {
            DebugWriter.WriteLine("filesync", 2, 29);
            // Must be set before Synchronize runs, because fileSyncController_SessionProgressEvent
            // reads this field on every progress event.
            this._syncProfileActions = profileActions;

            FileSyncResult result = new FileSyncResult();

            // Later steps here may change the profile's scope filter, for example
            // RemoveInvalidScopeFilterValues. This snapshot is written back in the finally block,
            // so the profile leaves this method with the filter it came in with.
            var originalValues = StoreOriginalFilterValues(profileActions.ScopeFilter);

            var fileSyncController = new HashModeInitiatingServerFileSyncController();

            // set up the notifications before we start so that we're sure to get all of them
            fileSyncController.SessionProgressEvent += fileSyncController_SessionProgressEvent;

            try
            {
                // The flag is set inside the try so the finally block clears it on every exit,
                // including the early returns below.
                ServiceSyncStatus.ExecutingMakeSyncClientCall = true;
                // Whitespace-only paths count as blank. The result is filled from a controller
                // that never ran, and no sync takes place.
                if (string.IsNullOrEmpty(localFolderPath.Trim()) || string.IsNullOrEmpty(remoteFolderPath.Trim()))
                {
                    result.Update(fileSyncController);
                    return result;
                }
                DetectChangesHelper.ChangeResponse changeDetectionResponse = null;
                ConfigureSyncParameters(profileActions, folderToSync);

                // With dependency links, change detection is skipped and changeDetectionResponse
                // stays null. Later steps, including CleanupAfterSynchronize, then receive null.
                if (dependencyLinks != null)
                {
                    ConfigureParamsForContentDependencies(profileActions, dependencyLinks, folderToSync);
                }
                else
                {
                    changeDetectionResponse = GetChangeDetectionResponse(localFolderPath, remoteFolderPath, profileActions);
                    // Only a non-null response with no included files ends the run early, after
                    // cleaning up detection state. A null response means no answer was produced,
                    // so the sync goes ahead.
                    if (changeDetectionResponse != null && (changeDetectionResponse.IncludedFiles == null || changeDetectionResponse.IncludedFiles.Count < 1))
                    {
                        DebugWriter.WriteLine("esync", "No need to sync as there are no changes between the 2 folders.", 1, 58);
                        FileSyncChangeDetectionHelper.CleanupAfterSynchronize(profileActions, changeDetectionResponse);
                        result.Update(fileSyncController);
                        return result;
                    }
                }
                // Runs after change detection, so detection still sees the filter as configured,
                // and only the real sync uses the reduced one.
                BaseEkFileSyncOrchestrator.RemoveInvalidScopeFilterValues(profileActions);
                return ExecuteActualFileSync(localFolderPath, remoteFolderPath, profileActions, folderToSync, result, fileSyncController, changeDetectionResponse);
            }
            catch (Exception e)
            {
                ConsoleWriter.WriteLine(e);
                // A bare throw keeps the original stack trace. The finally block still restores
                // the filter and detaches the handler.
                throw;
            }
            finally
            {
                RestoreOriginalFilterValues(originalValues, profileActions.ScopeFilter);
                if (fileSyncController != null)
                {
                    fileSyncController.SessionProgressEvent -= fileSyncController_SessionProgressEvent;
                }
                ServiceSyncStatus.ExecutingMakeSyncClientCall = false;
            }
        }

        /// <summary>
        /// Builds closures that call the remote site's communication service and gives them to both
        /// providers. Which pair of delegates is built depends on ExplicitDetectChanges: with the
        /// flag, the hash-code getter and setter are built; without it, the file-attribute pair is
        /// built. The other pair stays null on both providers.
        /// </summary>
        private void SetUpProviderDelegates(HashModeInitiatingServerLocalFileSyncProvider localProvider,
            HashModeInitiatingServerRemoteFileSyncProvider remoteProvider, ISyncProfileActions profileActions, Microsoft.Synchronization.Files.Extended.FileSyncOptions options)
        {
            // Metadata calls go to a service address on a fixed port on RemoteServerName. File
            // contents come from RemoteUrl instead, as used in getRemoteFileStreamFunction.
            string wcfUrl = string.Format("http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", profileActions.RemoteServerName);
            Func<List<FileHashCode>, ActionResult<FileHashCode>> remoteHashCodeRetrieverFunction = null;
            Action<List<string>, List<FileHashCode>, List<string>> setHashCodesForRemoteFilesAction = null;
            Func<List<SyncedFileAttributes>, ActionResult<SyncedFileAttributes>> remoteFileAttributesRetrieverFunction = null;
            Action<List<string>, List<SyncedFileAttributes>, List<string>>
                setFileAttributesForRemoteFilesAction = null;
            if (options.HasFlag(Microsoft.Synchronization.Files.Extended.FileSyncOptions.ExplicitDetectChanges))
            {
                // Callers of this delegate must handle the possibility of a null return, in which
                // case an exception of their choice should be gracefully logged/thrown but which
                // should not interfere with the syncing of other artifacts.
                remoteHashCodeRetrieverFunction = hashCodes =>
                    RemotePeerCallHelper.GetResultFromRemoteSiteCommService<ActionResult<FileHashCode>>(
                        "GetHashCodesForFileSync", new object[] { hashCodes }, wcfUrl);

                setHashCodesForRemoteFilesAction = (tempFileFullNames, hashCodes, realFullFileNames) =>
                {
                    RemotePeerCallHelper.GetResultFromRemoteSiteCommService<ActionResultBoolean>(
                        "SetHashCodesForRemoteFiles",
                        new object[] { tempFileFullNames, hashCodes, realFullFileNames }, wcfUrl);
                };
            }
            else
            {
                // Callers of this delegate must handle the possibility of a null return, in which
                // case an exception of their choice should be gracefully logged/thrown but which
                // should not interfere with the syncing of other artifacts.
                remoteFileAttributesRetrieverFunction =
                    fileAttributes =>
                        RemotePeerCallHelper.GetResultFromRemoteSiteCommService<ActionResult<SyncedFileAttributes>>(
                            "GetFileAttributesForFileSync", new object[] { fileAttributes }, wcfUrl);

                setFileAttributesForRemoteFilesAction =
                    (tempFileFullNames, fileAttributes, realFullFileNames) =>
                    {
                        RemotePeerCallHelper.GetResultFromRemoteSiteCommService<ActionResultBoolean>(
                            "SetFileAttributesForRemoteFilesAction",
                            new object[] { tempFileFullNames, fileAttributes, realFullFileNames },
                            wcfUrl);
                    };
            }
            // Built in both modes, so the folder check is always available to both providers.
            Func<string, ActionResultBoolean> isRemotePathFolderFunction = fullPath =>
            {
                return RemotePeerCallHelper.GetResultFromRemoteSiteCommService<ActionResultBoolean>(
                    "IsRemotePathFolder",
                    new object[] { fullPath }, wcfUrl);
            };

            string url = profileActions.RemoteUrl;
            // Downloads the stream and then fetches the hash codes for the files it mapped. The
            // hash retriever passed here is null when ExplicitDetectChanges is off.
            Func<BaseFileDataRetriever, Stream> getRemoteFileStreamFunction = dataRetriever =>
            {
                RemoteFileStreamDownloader remoteFileStreamDownloader = new RemoteFileStreamDownloader();
                Stream remoteFileStream = remoteFileStreamDownloader.GetStreamFromRemote(dataRetriever,
                    url);
                RemoteFileHashDownloader remoteFileHashDownloader = new RemoteFileHashDownloader();
                remoteFileHashDownloader.GetHashCodesFromRemoteAndSetItLocally(
                    remoteFileStreamDownloader.RemoteFilePathToLocalPathLookUp, remoteHashCodeRetrieverFunction,
                    profileActions);
                return remoteFileStream;
            };

            // Initiating side (local)
            // The local provider does not maintain file hash codes (stores flag instead), so the local
            // one never uses setHashCodesForRemoteFilesAction (setFileAttributesForRemoteFilesAction)
            localProvider.InstanceState.RemoteHashCodeRetrieverFunction = remoteHashCodeRetrieverFunction;
            localProvider.InstanceState.RemoteFileAttributesRetrieverFunction =
                remoteFileAttributesRetrieverFunction;
            localProvider.InstanceState.Profile = profileActions;
            localProvider.InstanceState.IsRemotePathFolder = isRemotePathFolderFunction;
            localProvider.GetRemoteFileStream = getRemoteFileStreamFunction;

            // Peer server from initiating standpoint (remote)
            remoteProvider.InstanceState.RemoteHashCodeRetrieverFunction = remoteHashCodeRetrieverFunction;
            remoteProvider.InstanceState.RemoteFileAttributesRetrieverFunction =
                remoteFileAttributesRetrieverFunction;
            // Only the remote provider gets the setter actions, matching the comment above about
            // the local provider.
            remoteProvider.InstanceState.SetHashCodesForRemoteFilesAction = setHashCodesForRemoteFilesAction;
            remoteProvider.InstanceState.SetFileAttributesForRemoteFilesAction =
                setFileAttributesForRemoteFilesAction;
            remoteProvider.InstanceState.Profile = profileActions;
            remoteProvider.InstanceState.IsRemotePathFolder = isRemotePathFolderFunction;
            remoteProvider.GetRemoteFileStream = getRemoteFileStreamFunction;
        }

        /// <summary>
        /// Returns the unchanged result if a strategy cancels. That return comes before the try, so
        /// FinalizeAfterFileSyncCompletion and the completion notification do not run in that case.
        /// Otherwise it creates and wires the providers, runs the controller, and collects preview
        /// data before filling in the result.
        /// </summary>
        private FileSyncResult ExecuteActualFileSync(string localFolderPath, string remoteFolderPath, ISyncProfileActions profileActions, FolderToSync folderToSync, FileSyncResult result, HashModeInitiatingServerFileSyncController fileSyncController, DetectChangesHelper.ChangeResponse changeDetectionResponse)
        {
            // An attribute mask of zero excludes no files by attribute, so only the name and
            // subdirectory lists filter.
            var syncFilter = new Microsoft.Synchronization.Files.Extended.FileSyncScopeFilter(profileActions.ScopeFilter.FileNameExcludes, profileActions.ScopeFilter.SubdirectoryExcludes, (FileAttributes)0, profileActions.ScopeFilter.FileNameIncludes);
            LogSyncScopeFilter(profileActions.ScopeFilter, localFolderPath, remoteFolderPath, folderToSync, profileActions.SourceServerName, profileActions.RemoteServerName);
            var strategyParam = new HashModeFolderSyncNotificationStrategyParam()
            {
                Filter = syncFilter,
                FolderToSync = folderToSync,
                LocalFolderPath = localFolderPath,
                Profile = profileActions,
                RemoteFolderPath = remoteFolderPath
            };
            if (PreSyncStrategyCancelledSync(strategyParam))
            {
                return result;
            }
            var syncDirection = profileActions.SyncDirection;
            HashModeInitiatingServerLocalFileSyncProvider localProvider = null;
            HashModeInitiatingServerRemoteFileSyncProvider remoteProvider = null;
            try
            {
                // The Guid.Empty value is always overwritten on the next line. The replica id
                // comes from an id file whose name is derived from both paths and the profile.
                var replicaId = Guid.Empty;
                replicaId = FileSyncUtils.GetReplicaId(Path.Combine(FileSyncUtils.GetPathTypeFromFolderPath(localFolderPath, profileActions, folderToSync),
                    KnowledgeFileHelper.GetIdFileName(localFolderPath, remoteFolderPath, profileActions)));

                var options = ConfigureFileSyncOptions(profileActions);

                localProvider = new HashModeInitiatingServerLocalFileSyncProvider();
                localProvider.SetUp(
                    replicaId: replicaId,
                    rootDirectoryPath: localFolderPath,
                    scopeFilter: syncFilter,
                    fileSyncOptions: options,
                    syncParams: profileActions,
                    folderToSync: folderToSync);

                // The remote provider is given the local provider. This lets
                // RunLocalProviderDetectChangesTask below reach it.
                remoteProvider = new HashModeInitiatingServerRemoteFileSyncProvider(
                    remoteFolderPath: remoteFolderPath,
                    _basicProfile: profileActions,
                    localProvider: localProvider);
                // Must come after both providers exist and the options are known, because the
                // options choose between the hash and attribute delegates.
                SetUpProviderDelegates(localProvider, remoteProvider, profileActions, options);

                SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.FileSyncStarted, profileActions.RequestState.StatusInfo);

                SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.SettingUpParams, profileActions.RequestState.StatusInfo);
                // Both providers initialize concurrently. The detect-changes task and Synchronize
                // are called only after ExecuteInParallel returns.
                TaskParallelizer.ExecuteInParallel(() =>
                {
                    localProvider.Initialize();
                },
                    () =>
                    {
                        remoteProvider.Initialize(options, folderToSync, localFolderPath, remoteFolderPath);
                    });
                remoteProvider.RunLocalProviderDetectChangesTask();
                DebugWriter.WriteLine("filesync", "Going to fileSyncController.Synchronize()", 1, 232);
                SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.FileSyncActualCall, profileActions.RequestState.StatusInfo);

                fileSyncController.Synchronize(localProvider, remoteProvider, profileActions, syncDirection,
                    folderToSync, localFolderPath, remoteFolderPath);
                DebugWriter.WriteLine("filesync", "Completed fileSyncController.Synchronize()", 1, 235);
                // Collects preview data while the providers are still alive. The finally block
                // disposes them afterwards.
                PreviewChangeCollector.CollectHashModeFileSyncPreviewChanges(profileActions, localProvider, remoteProvider);
                result.Update(fileSyncController);
                return result;
            }
            catch (Exception e)
            {
                ConsoleWriter.WriteLine(e);
                // The error notification is sent before the rethrow. The finally block then still
                // sends the completion notification.
                FolderSyncNotificationStrategyRouter.OnAfterFolderSyncRunErrorFromLocal(e, strategyParam);
                throw;
            }
            finally
            {
                // The providers are passed by ref so the cleanup method can dispose them and null
                // these locals.
                FinalizeAfterFileSyncCompletion(localFolderPath, remoteFolderPath, strategyParam, changeDetectionResponse, profileActions, ref localProvider, ref remoteProvider);
            }
        }


        /// <summary>
        /// Asks the strategies via OnAfterFolderSyncRunStartFromLocal and returns true if any of
        /// them set Cancel. The first cancelling entry's strategy type is logged.
        /// </summary>
        protected bool PreSyncStrategyCancelledSync(HashModeFolderSyncNotificationStrategyParam strategyParam)
        {
            var syncCommandEventArgsList = new List<SyncCommandEventArgs>();
            FolderSyncNotificationStrategyRouter.OnAfterFolderSyncRunStartFromLocal(strategyParam, syncCommandEventArgsList);
            if (syncCommandEventArgsList != null)
            {
                var syncCommandEventArgsToUse = syncCommandEventArgsList.Where(p => p.SyncCancellationArgs != null && p.SyncCancellationArgs.Cancel).FirstOrDefault();
                if (syncCommandEventArgsToUse != null)
                {
                    DebugWriter.WriteLine("warning", string.Format("The esync request has been cancelled as the eSync Strategy '{0}' requested the same. Please try again later.", syncCommandEventArgsToUse.StrategyTypeRequestingCancellation.FullName), 1, 268);
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Starts from the translated base options. Both hash-mode branches add the same
        /// ExplicitDetectChanges flag and status record and differ only in the logged text, so the
        /// outcome depends only on EnableFileSyncHashMode. For example, with hash mode on and
        /// permanent delete off, the result is base | ExplicitDetectChanges | the three Recycle
        /// flags.
        /// </summary>
        private static Microsoft.Synchronization.Files.Extended.FileSyncOptions ConfigureFileSyncOptions(ISyncProfileActions profileActions)
        {
            Microsoft.Synchronization.Files.Extended.FileSyncOptions options = FileSyncTranslator.TranslateHashMode(SyncEnumeration.FileSyncOptions);
            if (Safe.List(profileActions.ScopeFilter.FileNameIncludes) && CommonConfig.EnableFileSyncHashMode())
            {
                DebugWriter.WriteLine("filesync", "File Hashes are used during synchronization [file name filter].", 1, 285);
                options = Microsoft.Synchronization.Files.Extended.FileSyncOptions.ExplicitDetectChanges | options;
                SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.FileHashUsed, profileActions.RequestState.StatusInfo);
            }
            else if (CommonConfig.EnableFileSyncHashMode())
            {
                DebugWriter.WriteLine("filesync", "File Hashes are used during synchronization [as configured].", 1, 292);
                options = Microsoft.Synchronization.Files.Extended.FileSyncOptions.ExplicitDetectChanges | options;
                SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.FileHashUsed, profileActions.RequestState.StatusInfo);
            }

            // see the comments in the constants' declaration, but in short, we enable this setting so that we get better
            // performance on the peer side of eSync, at the cost of not gracefully deleting files.  (Because we do a raw delete,
            // which by the way is far faster than a graceful delete).  This should only be done when user is intentionally 
            // syncing (replacing content) over the remote site.  A graceful delete might be needed if the service stops
            // in the middle of deleting files.
            if (!CommonConfig.PermanentDeleteFileSyncLosers())
            {
                DebugWriter.WriteLine("filesync", "Files are recycled, and not permanently deleted.", 1, 299);
                options = options
                    | Microsoft.Synchronization.Files.Extended.FileSyncOptions.RecycleConflictLoserFiles
                    | Microsoft.Synchronization.Files.Extended.FileSyncOptions.RecycleDeletedFiles
                    | Microsoft.Synchronization.Files.Extended.FileSyncOptions.RecyclePreviousFileOnUpdates;

                SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.NoPermanentDelete, profileActions.RequestState.StatusInfo);
            }
            return options;
        }

        /// <summary>
        /// Steps run in this order: change-detection cleanup, provider disposal, hash store save,
        /// then queued temp deletes. OnAfterFolderSyncRunCompleteFromLocal runs in the finally
        /// block, so strategies are told even if a step throws.
        /// </summary>
        private static void FinalizeAfterFileSyncCompletion(string localFolderPath, string remoteFolderPath, HashModeFolderSyncNotificationStrategyParam strategyParam, DetectChangesHelper.ChangeResponse changeDetectionResponse, ISyncProfileActions profileActions, ref HashModeInitiatingServerLocalFileSyncProvider localProvider, ref HashModeInitiatingServerRemoteFileSyncProvider remoteProvider)
        {
            try
            {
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

                // The lock object is static on the base class, so concurrent syncs cannot save the
                // persistent hash store at the same time.
                lock (BaseEkFileSyncOrchestrator._persistentFileHashStorageSaveSyncLock)
                {
                    PersistentFileHashStorage.Save();
                }

                // The deletes are not awaited. This method can return, and the completion
                // notification can fire, before the temp files are gone.
                WorkParallelizer.ExecuteWithoutWait(() =>
                {
                    TempFileHelper.RunQueuedFileDeletes(localFolderPath);
                });
            }
            finally
            {
                FolderSyncNotificationStrategyRouter.OnAfterFolderSyncRunCompleteFromLocal(strategyParam);
            }
        }

        /// <summary>
        /// Without stage data (e1 null), no progress status is saved, but the strategy handler is
        /// still called with both arguments.
        /// </summary>
        private void fileSyncController_SessionProgressEvent(Microsoft.Synchronization.Extended.SyncStagedProgressEventArgs e1, Microsoft.Synchronization.Extended.SyncOrchestratorStateChangedEventArgs e2)
        {
            if (e1 != null)
            {
                // With CompletedWork 5 and TotalWork 20, for example, the text begins
                // "CompletedWork=5,TotalWork=20,Stage=" followed by the stage.
                String fsPara = String.Format("CompletedWork={0},TotalWork={1},Stage={2}",
                    e1.CompletedWork, e1.TotalWork, e1.Stage);
                SyncStatusInfoList.SaveSyncInformation(
                    _syncProfileActions,
                    SyncStatusCode.SynchProgress,
                    _syncProfileActions.RequestState.StatusInfo,
                    StatusType.FileSyncPara,
                    fsPara);
            }
            ESyncNotificationStrategyLocalHandler.OnLocalHashModeFileSyncProgress(e1, e2, _syncProfileActions);
        }
    }
}
