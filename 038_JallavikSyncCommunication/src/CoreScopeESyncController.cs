/*
 * Runs the core-scope eSync work for a profile in two passes, one for files and one for the
 * database. Each pass writes a STARTED debug marker and, in a finally block, an END marker, so the
 * END marker is written even when the pass throws. The file pass either gives the whole job to
 * FileSyncRetryProcessManager or, when storage account credentials are set, drives a
 * BlobSyncClient folder by folder through SyncFileToBlob. The database pass loads server info,
 * decides whether the run is an initial sync and stores server info; if the profile asks for
 * database sync, it then trims scopes, runs the regular DB sync and hands off to the UGC extender.
 * Both passes read the profile and site configuration held by the base controller.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Framework;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;
using System.IO;
using Jallavik.Sync.Framework;
using Jallavik.Cms.Common;
using Jallavik.Cloud.Common;

namespace Jallavik.Sync.Communication
{
    [Serializable]
    internal class CoreScopeESyncController : BaseESyncController
    {
        internal CoreScopeESyncController()
        {
        }

        /// <summary>
        /// Overrides the base file-sync step. Which branch runs depends only on the storage account
        /// settings, not on the profile.
        /// </summary>
        protected override void ExecuteFileSync()
        {
            try
            {
                DebugWriter.WriteLine(DebugArea.Demarcation, "STARTED=" + ProcessArea.ESyncFileSync.ToString());

                // The blob path needs both the storage account name and key to be non-empty. If
                // either one is null or empty, the retry manager runs the whole sync using the
                // profile's file filters, with GetFileSyncFilters called with false.
                var useOldFileSyncAPI = String.IsNullOrEmpty(_storageAccountName) || String.IsNullOrEmpty(_storageAccountKey);
                if (useOldFileSyncAPI)
                {
                    FileSyncRetryProcessManager.ExecuteFileSync(ProfileActions, RemoteSiteConfigData, SiteConfigData, new SyncOperationParams() { Filter = ProfileActions.GetFileSyncFilters(false) });

                } else
                {
                    // Before the blob client is built, the remote URL is rewritten so that the
                    // data sync service path points at the file sync service path. The result is
                    // stored back into ProfileActions.RemoteUrl. A URL that does not contain that
                    // path is left unchanged.
                    ProfileActions.RemoteUrl = ProfileActions.RemoteUrl.Replace("Jallavik.DbSync.Service/DataSyncService.svc", "Jallavik.Sync.SyncServices/FileSyncService2.svc");
                    // The using block disposes the client after the selected folders are
                    // processed, and also when one of the folder syncs throws.
                    using (BlobSyncClient syncClient = new BlobSyncClient(_containerConfigName, _storageAccountName, _storageAccountKey))
                    {
                        BlobSyncDirection blobDirection = BlobSyncDirection.Down;
                        // Both maps to a two-way blob Sync and Up maps to Up. Every other
                        // direction, including Down, becomes Down.
                        switch (ProfileActions.SyncDirection)
                        {
                            case SyncDirection.Both:
                                blobDirection = BlobSyncDirection.Sync;
                                break;

                            case SyncDirection.Up:
                                blobDirection = BlobSyncDirection.Up;
                                break;

                            default:
                                blobDirection = BlobSyncDirection.Down;
                                break;
                        }

                        // Each selected folder uses the same client and direction. A non-empty
                        // _containerAddress replaces the per-folder container name for every
                        // folder. For example, with it empty the assets go to container "assets";
                        // with it set to "x", every selected folder goes to "x" and only the
                        // resource folder name keeps them apart.
                        if (ProfileActions.SyncAssets)
                        {
                            SyncFileToBlob(syncClient, ProfileActions, SiteConfigData.AssetsPath, FolderToSync.Assets, !String.IsNullOrEmpty(_containerAddress) ? _containerAddress : "assets", "assets", blobDirection);
                        }

                        if (ProfileActions.SyncUploadedImages)
                        {
                            SyncFileToBlob(syncClient, ProfileActions, SiteConfigData.UploadedImagesPath, FolderToSync.Uploadedimages, !String.IsNullOrEmpty(_containerAddress) ? _containerAddress : "uploadedimages", "uploadedimages", blobDirection);
                        }

                        if (ProfileActions.SyncUploadedFiles)
                        {
                            SyncFileToBlob(syncClient, ProfileActions, SiteConfigData.UploadedFilesPath, FolderToSync.Files, !String.IsNullOrEmpty(_containerAddress) ? _containerAddress : "uploadedfiles", "uploadedfiles", blobDirection);
                        }

                        if (ProfileActions.SyncPrivateAssets)
                        {
                            SyncFileToBlob(syncClient, ProfileActions, SiteConfigData.PrivateAssetsPath, FolderToSync.PrivateAssets, !String.IsNullOrEmpty(_containerAddress) ? _containerAddress : "privateassets", "privateassets", blobDirection);
                        }

                        if (ProfileActions.SyncAssetLibrary)
                        {
                            SyncFileToBlob(syncClient, ProfileActions, SiteConfigData.AssetLibraryPath, FolderToSync.AssetLibrary, !String.IsNullOrEmpty(_containerAddress) ? _containerAddress : "assetlibrary", "assetlibrary", blobDirection);
                        }

                        if (ProfileActions.SyncTemplates)
                        {
                            // Templates are synced from the site root path, not from a dedicated
                            // folder.
                            SyncFileToBlob(syncClient, ProfileActions, SiteConfigData.SitePath, FolderToSync.TemplateFile, !String.IsNullOrEmpty(_containerAddress) ? _containerAddress : "ektronwad-sync-template", "ektronwad-sync-template", blobDirection);
                        }
                    }
                }
            }
            finally
            {
                DebugWriter.WriteLine(DebugArea.Demarcation, "END=" + ProcessArea.ESyncFileSync.ToString());
            }
        }

        /// <summary>
        /// Wraps one blob synchronization between a Started and an Ended folder-status log entry.
        /// The logged folder name is the last path segment, so a path ending in "assets" logs
        /// "assets", while a path ending in a separator logs an empty name. If Synchronize throws,
        /// the Ended entry is not written and the exception goes to the caller.
        /// </summary>
        protected void SyncFileToBlob(BlobSyncClient syncClient, BasicSyncProfile profileActions, string pathToSync, FolderToSync folderToSync, string containerAddress, string resourceFolderName, BlobSyncDirection blobDirection)
        {
            SyncCommLogger.LogFolderSyncStatus(profileActions, folderToSync, FileSyncStatus.Started, "", Path.GetFileName(pathToSync));
            syncClient.BlobSyncService.Synchronize(profileActions, pathToSync, containerAddress, resourceFolderName, blobDirection);
            SyncCommLogger.LogFolderSyncStatus(profileActions, folderToSync, FileSyncStatus.Ended, "", Path.GetFileName(pathToSync));
        }


        /// <summary>
        /// Overrides the base database-sync step. Server info is loaded for the local and remote
        /// site configurations first. The initial-sync flag is then set from the detector, before
        /// server info is stored and before all sites are updated with IsInitialSync.
        /// </summary>
        protected override void ExecuteDatabaseSync()
        {
            try
            {
                DebugWriter.WriteLine(DebugArea.Demarcation, "STARTED=" + ProcessArea.ESyncDBSync.ToString());

                ProfileActions.RequestState.ServerInfo.Load(ProfileActions.SitePath, ProfileActions.LocalSiteConnString, ProfileActions.RemoteSiteConnString, new List<SiteConfigurationData> { SiteConfigData, RemoteSiteConfigData });
                // The detector reports an initial sync when either side lacks a database
                // provisioned for sync that holds at least one scope.
                SetInitialSyncFlag(InitialSyncDetector.IsInitialSyncForProfileESync(ProfileActions));

                ServerInfoHelper.StoreServerInfo(ProfileActions, _originalSyncProfileSiteUrl);
                ServerInfoHelper.UpdateAllSitesServerInfo(ProfileActions, IsInitialSync);

                // do regular db sync
                if (_profileActions.SyncDatabase)
                {
                    // Scopes are removed from the profile's DBScope list before
                    // ExecuteRegularProfileDBSync builds its request parameters from that profile.
                    HandleProfileScopeRemovalForUGCSync();

                    ExecuteRegularProfileDBSync(_profileActions, SiteConfigData.Version);

                    // Runs only after the regular DB sync has returned without throwing, and is
                    // given this controller.
                    var handler = new UGCExtendorForRegularDBSync(this);
                    handler.ExecuteSync();
                }
            }
            finally
            {
                DebugWriter.WriteLine(DebugArea.Demarcation, "END=" + ProcessArea.ESyncDBSync.ToString());
            }
        }

        // Since collection scope depends on UGC Scope and since UGC Scope syncs collection scope too, so we need to selectively
        // remove UGC Scope from regular database sync profile (if it was selected in the regular database sync profile)
        private void HandleProfileScopeRemovalForUGCSync()
        {
            // Users is removed only when SyncUGCVirtualScope has a value and that value is true. A
            // null flag leaves Users in the list.
            if (_profileActions.SyncUGCVirtualScope != null)
            {
                if (_profileActions.SyncUGCVirtualScope.Value && (_profileActions.DBScope != null && _profileActions.DBScope.Contains(SyncDBScope.Users)))
                {
                    _profileActions.DBScope.Remove(SyncDBScope.Users);
                }
            }

            // CollectionData is removed whenever it is present, whatever the UGC flag says. Both
            // removals change the profile's own DBScope list.
            if (_profileActions.DBScope != null && _profileActions.DBScope.Contains(SyncDBScope.CollectionData))
            {
                _profileActions.DBScope.Remove(SyncDBScope.CollectionData);
            }
        }

        /// <summary>
        /// Records SyncStarted first, and SyncCompleted on a normal return, including the early
        /// return when no scopes remain. On any exception it writes the exception out, saves a
        /// ServerDataRetrievalError detail with the innermost error message and rethrows, so
        /// SyncCompleted is then not saved.
        /// </summary>
        internal void ExecuteRegularProfileDBSync(SyncProfileActions profileActions, string version)
        {
            DebugWriter.MarkMethodEntry(DebugArea.DBSync, 1, false);

            SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.SyncStarted, profileActions.RequestState.StatusInfo, StatusType.Operation);

            try
            {
                long profileID = 0;
                // A SyncID that is not a valid 64-bit integer leaves profileID at 0 instead of
                // failing. For example, "42" gives 42 and "abc" gives 0.
                Int64.TryParse(profileActions.SyncID, out profileID);

                OptionalDataSyncRequestParams opts = new OptionalDataSyncRequestParams();
                opts.IsInitialSync = IsInitialSync;
                opts.ForceInitialSync = profileActions.ForcePreInit;
                opts.LocalWebUri = profileActions.WebSitePath;
                opts.RemoteWebUri = profileActions.RemoteWebSitePath;
                opts.ProfileId = profileID;
                opts.UserId = profileActions.UserId;
                opts.UserTimeZone = profileActions.UserTimeZone;

                CreateDataSyncRequestParameters createParams = new CreateDataSyncRequestParameters(profileActions, opts);
                createParams.LocalConnectionString = profileActions.LocalSiteConnString;
                createParams.SiteVersion = version;
                createParams.RemoteConnectionString = profileActions.RemoteSiteConnString;
                // The Initial scope provider is used only when IsInitialSync has a value and that
                // value is true. A null or false value selects the Eksync provider.
                createParams.DBSyncScopeProvider = opts.IsInitialSync.HasValue && opts.IsInitialSync.Value ? SyncScopeProvider.Initial : SyncScopeProvider.Eksync;
                createParams.LocalSiteVersion = CmsVersionParser.GetVersion(this._siteConfigData);

                // CollectionData is also taken out of the computed scope list before the empty
                // check, so a list holding only CollectionData counts as empty.
                if ((createParams.RealDBSyncScopes != null) && createParams.RealDBSyncScopes.Contains(SyncDBScope.CollectionData))
                {
                    createParams.RealDBSyncScopes.Remove(SyncDBScope.CollectionData);
                }

                // When no scopes are left, the run is recorded as completed and no request is
                // created or sent.
                if ((createParams.RealDBSyncScopes == null) || (createParams.RealDBSyncScopes.Count == 0))
                {
                    DebugWriter.WriteLine(DebugArea.DBSync, "RealDBSyncScopes is NULL or EMPTY, will not continue this DB sync. This can happen when UGC and NT are the only scope selected.");
                    SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.SyncCompleted, profileActions.RequestState.StatusInfo, StatusType.Operation);
                    return;
                }

                StringBuilder sb = new StringBuilder();
                // Builds the debug text with each scope name followed by a comma, so two scopes
                // log as "[First,Second,]".
                for (int index = 0; index < createParams.RealDBSyncScopes.Count; ++index)
                {
                    sb.Append(createParams.RealDBSyncScopes[index].ToString() + ",");
                }

                DebugWriter.WriteLine(DebugArea.DBSync, "RealDBSyncScopes is: [" + sb.ToString() + "]");

                // Both the request creation and the run sit inside the try, so a failure in either
                // is recorded as an error detail and rethrown.
                DataSyncRequest request = DBSyncHelper.CreateDataSyncRequest(createParams, profileActions);
                DBSyncHelper.RunDataSync(request, profileActions);
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.ServerDataRetrievalError, profileActions.RequestState.StatusInfo, StatusType.Detail, "", Jallavik.Sync.Framework.ExceptionReader.GetInnerMostError(ex).Message);
                throw;
            }

            SyncStatusInfoList.SaveSyncInformation(profileActions, SyncStatusCode.SyncCompleted, profileActions.RequestState.StatusInfo, StatusType.Operation);
        }
    }
}
