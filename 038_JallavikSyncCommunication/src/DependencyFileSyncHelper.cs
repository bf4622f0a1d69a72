using System.Collections.Generic;

using Jallavik.FileSync.Common;
using Jallavik.FileSync.Framework;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// Copies the files that resolved dependency links rely on, one folder kind at a time, and
    /// returns the changes that were skipped in each folder.
    /// </summary>
    internal static class DependencyFileSyncHelper
    {
        internal static Dictionary<FolderToSync, FileSyncStatusInfoList>
                            SyncDependentFiles(ISyncProfileActions syncParams, List<ContentDependencyLink> dependencyLinks, SiteConfigurationData siteConfigData, SiteConfigurationData remoteSiteConfigData)
        {
            // The flags are worked out before any sync runs, so the set of folders synced is fixed
            // by the links as they are passed in.
            bool hasDependentUploadedImage = ContentDependencyFilter.ContainsUploadedImagesDependency(dependencyLinks);
            bool hasDependentUploadedFile = ContentDependencyFilter.ContainsUploadedFilesDependency(dependencyLinks);

            bool hasDependentAsset = ContentDependencyFilter.ContainsAssetsDependency(dependencyLinks);
            bool hasDependentPrivateAsset = ContentDependencyFilter.ContainsPrivateAssetsDependency(dependencyLinks);
            bool hasDependentAssetLibrary = ContentDependencyFilter.ContainsAssetLibraryDependency(dependencyLinks);

            bool hasDependentWorkArea = ContentDependencyFilter.ContainsWorkAreaDependency(dependencyLinks);
            bool hasDependentCustom = ContentDependencyFilter.ContainsCustomDependency(dependencyLinks);

            DebugWriter.WriteLine("esync", string.Format("SyncEnumeration.DisableFileSyncProvider={0}", SyncEnumeration.DisableFileSyncProvider));

            ((ISyncProfile)syncParams).RemoteUrl = ((ISyncProfile)syncParams).RemoteUrl.Replace("Jallavik.DbSync.Service/DataSyncService.svc", "Jallavik.Sync.SyncServices/FileSyncService2.svc");

            // Keyed by folder; a folder is only present if its sync ran and
            // CollectSkippedSyncChanges added to it.
            var syncChangesSkippedFilesDict = new Dictionary<FolderToSync, FileSyncStatusInfoList>();

            try
            {
                // The skip setting is set on the shared profile and reset in the finally block, so
                // it does not stay on for later syncs, even after an exception.
                CoreSyncHelper.SetParamValueForSkipFileSyncChanges(syncParams);

                // When the file sync provider is disabled, no folder is synced and an empty
                // dictionary is returned.
                if (!SyncEnumeration.DisableFileSyncProvider)
                {
                    List<FileSyncResult> fileSyncResults = new List<FileSyncResult>();

                    #region Assets
                    if (hasDependentAsset)
                    {
                        DebugWriter.WriteLine("esync", string.Format("---------- Started SyncFiles for Assets ----------"));

                        fileSyncResults.AddRange(SyncFiles(
                            siteConfigData: siteConfigData,
                            remoteSiteConfigData: remoteSiteConfigData,
                            syncParams: syncParams,
                            folderToSync: FolderToSync.AssetsDir,
                            dependencyLinks: ContentDependencyFilter.GetAssetsDependencies(dependencyLinks)
                            ));

                        DebugWriter.WriteLine("esync", string.Format("---------- Completed SyncFiles for Assets ----------"));

                        FileSyncRetryProcessManager.CollectSkippedSyncChanges(FolderToSync.AssetsDir, syncChangesSkippedFilesDict, syncParams, fileSyncResults);
                    }
                    #endregion Assets

                    #region PrivateAssets
                    if (hasDependentPrivateAsset)
                    {
                        DebugWriter.WriteLine("esync", string.Format("---------- Started SyncFiles for PrivateAssets ----------"));

                        // The results list is reused, so it is cleared before each folder;
                        // otherwise skipped changes from the previous folder would be collected
                        // again under this one.
                        fileSyncResults.Clear();
                        fileSyncResults.AddRange(SyncFiles(
                            siteConfigData: siteConfigData,
                            remoteSiteConfigData: remoteSiteConfigData,
                            syncParams: syncParams,
                            folderToSync: FolderToSync.PrivateRootAssetsDir,
                            dependencyLinks: ContentDependencyFilter.GetPrivateAssetsDependencies(dependencyLinks)
                            ));

                        DebugWriter.WriteLine("esync", string.Format("---------- Completed SyncFiles for PrivateAssets ----------"));

                        FileSyncRetryProcessManager.CollectSkippedSyncChanges(FolderToSync.PrivateRootAssetsDir, syncChangesSkippedFilesDict, syncParams, fileSyncResults);
                    }
                    #endregion PrivateAssets

                    #region Asset Library
                    // Recursive is set on the shared profile and never set back here, so every
                    // folder synced after this one, and any later use of the profile, also runs
                    // recursively.
                    if (hasDependentAssetLibrary)
                    {
                        ((ISyncProfile)syncParams).Recursive = true;

                        DebugWriter.WriteLine("esync", string.Format("---------- Started SyncFiles for AssetLibrary ----------"));

                        fileSyncResults.Clear();
                        fileSyncResults.AddRange(SyncFiles(
                            siteConfigData: siteConfigData,
                            remoteSiteConfigData: remoteSiteConfigData,
                            syncParams: syncParams,
                            folderToSync: FolderToSync.AssetLibrary,
                            dependencyLinks: ContentDependencyFilter.GetAssetLibraryDependencies(dependencyLinks)
                            ));

                        DebugWriter.WriteLine("esync", string.Format("---------- Completed SyncFiles for AssetLibrary ----------"));

                        FileSyncRetryProcessManager.CollectSkippedSyncChanges(FolderToSync.AssetLibrary, syncChangesSkippedFilesDict, syncParams, fileSyncResults);
                    }
                    #endregion Asset Library

                    #region Uploaded Images
                    if (hasDependentUploadedImage)
                    {
                        DebugWriter.WriteLine("esync", string.Format("---------- Started SyncFiles for UploadedImages ----------"));

                        fileSyncResults.Clear();
                        fileSyncResults.AddRange(SyncFiles(
                            siteConfigData: siteConfigData,
                            remoteSiteConfigData: remoteSiteConfigData,
                            syncParams: syncParams,
                            folderToSync: FolderToSync.UploadedImagesDir,
                            dependencyLinks: ContentDependencyFilter.GetUploadedImagesDependencies(dependencyLinks)
                            ));

                        DebugWriter.WriteLine("esync", string.Format("---------- Completed SyncFiles for UploadedImages ----------"));

                        FileSyncRetryProcessManager.CollectSkippedSyncChanges(FolderToSync.UploadedImagesDir, syncChangesSkippedFilesDict, syncParams, fileSyncResults);
                    }
                    #endregion Uploaded Images

                    #region Uploaded Files
                    if (hasDependentUploadedFile)
                    {
                        DebugWriter.WriteLine("esync", string.Format("---------- Started SyncFiles for UploadedFiles ----------"));

                        fileSyncResults.Clear();
                        fileSyncResults.AddRange(SyncFiles(
                            siteConfigData: siteConfigData,
                            remoteSiteConfigData: remoteSiteConfigData,
                            syncParams: syncParams,
                            folderToSync: FolderToSync.UploadedFilesDir,
                            dependencyLinks: ContentDependencyFilter.GetUploadedFilesDependencies(dependencyLinks)
                            ));

                        DebugWriter.WriteLine("esync", string.Format("---------- Completed SyncFiles for UploadedFiles ----------"));

                        FileSyncRetryProcessManager.CollectSkippedSyncChanges(FolderToSync.UploadedFilesDir, syncChangesSkippedFilesDict, syncParams, fileSyncResults);
                    }
                    #endregion Uploaded Files

                    #region WorkArea
                    if (hasDependentWorkArea)
                    {
                        DebugWriter.WriteLine("esync", string.Format("---------- Started SyncFiles for WorkArea ----------"));

                        fileSyncResults.Clear();
                        fileSyncResults.AddRange(SyncFiles(
                            siteConfigData: siteConfigData,
                            remoteSiteConfigData: remoteSiteConfigData,
                            syncParams: syncParams,
                            folderToSync: FolderToSync.WorkAreaDir,
                            dependencyLinks: ContentDependencyFilter.GetWorkAreaDependencies(dependencyLinks)
                            ));

                        DebugWriter.WriteLine("esync", string.Format("---------- Completed SyncFiles for WorkArea ----------"));

                        FileSyncRetryProcessManager.CollectSkippedSyncChanges(FolderToSync.WorkAreaDir, syncChangesSkippedFilesDict, syncParams, fileSyncResults);
                    }
                    #endregion WorkArea

                    #region Custom Folders
                    if (hasDependentCustom)
                    {
                        DebugWriter.WriteLine("esync", string.Format("---------- Started SyncFiles for Custom Folders (Template Folders) ----------"));

                        fileSyncResults.Clear();
                        fileSyncResults.AddRange(SyncFiles(
                            siteConfigData: siteConfigData,
                            remoteSiteConfigData: remoteSiteConfigData,
                            syncParams: syncParams,
                            folderToSync: FolderToSync.TemplatesDir,
                            dependencyLinks: ContentDependencyFilter.GetCustomDependencies(dependencyLinks)
                            ));

                        DebugWriter.WriteLine("esync", string.Format("---------- Completed SyncFiles for Custom Folders (Template Folders) ----------"));

                        FileSyncRetryProcessManager.CollectSkippedSyncChanges(FolderToSync.TemplatesDir, syncChangesSkippedFilesDict, syncParams, fileSyncResults);
                    }
                    #endregion
                }
            }
            finally
            {
                // This reset runs even when a folder sync throws; the exception still reaches the
                // caller.
                CoreSyncHelper.ResetParamValueForSkipFileSyncChanges(syncParams);
            }

            return syncChangesSkippedFilesDict;
        }

        /// <summary>
        /// Thin pass-through; dependencyLinks limits the sync to files tied to those links.
        /// </summary>
        private static List<FileSyncResult> SyncFiles(SiteConfigurationData siteConfigData, SiteConfigurationData remoteSiteConfigData,
                                ISyncProfileActions syncParams, FolderToSync folderToSync, List<ContentDependencyLink> dependencyLinks = null)
        {
            return WebSiteFolderSyncHelper.SyncFiles(siteConfigData, remoteSiteConfigData,
                            syncParams, folderToSync, dependencyLinks);
        }

    }

}
