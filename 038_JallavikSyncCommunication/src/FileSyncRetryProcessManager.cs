using System.Collections.Generic;
using System.Threading;

namespace Jallavik.Sync.Communication
{
    using Jallavik.FileSync.Common;
    using Jallavik.FileSync.Framework;

    /// <summary>
    /// Runs the file sync of a profile's site folders, one folder after the other, each with the
    /// statistics-based retries, and keeps the changes that were skipped (locked files) to sync
    /// them again at the end.
    /// </summary>
    internal static class FileSyncRetryProcessManager
    {
        /// <summary>
        /// Syncs the site folders the filters select (an asset, upload, template or work-area
        /// filter selects its folder) and then the skipped changes.
        /// </summary>
        internal static void ExecuteFileSync(
            ISyncProfileActions profileActions,
            SiteConfigurationData remoteSiteConfigData,
            SiteConfigurationData siteConfigData,
            SyncOperationParams executionParams,
            bool resetFileSyncRetryCounter = true)
        {
            SyncProfileActions syncParamsCopy = new SyncProfileActions(profileActions);
            Dictionary<FolderToSync, FileSyncStatusInfoList> skippedChangeListLookUp = new Dictionary<FolderToSync, FileSyncStatusInfoList>();
            List<FolderToSync> folders = new List<FolderToSync>();
            if (executionParams.Filter != null)
            {
                foreach (FileSyncFilter filter in executionParams.Filter)
                {
                    FolderToSync? folder = GetFolder(filter);
                    if (folder.HasValue && !folders.Contains(folder.Value))
                    {
                        folders.Add(folder.Value);
                    }
                }
            }

            foreach (FolderToSync folder in folders)
            {
                Dictionary<FolderToSync, FileSyncStatusInfoList> folderSkippedChanges = new Dictionary<FolderToSync, FileSyncStatusInfoList>();
                StatisticsBasedFileSyncRetryManager.ExecuteFolderSync(folder, remoteSiteConfigData, syncParamsCopy,
                    folderSkippedChanges, siteConfigData, executionParams, resetFileSyncRetryCounter);
                foreach (KeyValuePair<FolderToSync, FileSyncStatusInfoList> skipped in folderSkippedChanges)
                {
                    skippedChangeListLookUp[skipped.Key] = skipped.Value;
                }
            }

            RetrySyncForSkippedFiles(syncParamsCopy, remoteSiteConfigData, siteConfigData, skippedChangeListLookUp);
        }

        /// <summary>The site folder a file sync filter selects; null for the filters that select none.</summary>
        private static FolderToSync? GetFolder(FileSyncFilter filter)
        {
            switch (filter)
            {
                case FileSyncFilter.SyncAssetLibrary:
                    return FolderToSync.AssetLibrary;
                case FileSyncFilter.SyncAssets:
                    return FolderToSync.Assets;
                case FileSyncFilter.SyncPrivateAssets:
                    return FolderToSync.SitePrivateAssets;
                case FileSyncFilter.SyncUploadedFiles:
                    return FolderToSync.UploadedFiles;
                case FileSyncFilter.SyncUploadedImages:
                    return FolderToSync.UploadedImages;
                case FileSyncFilter.SyncTemplates:
                case FileSyncFilter.ExceptTemplates:
                    return FolderToSync.SitePath;
                case FileSyncFilter.SyncWorkArea:
                case FileSyncFilter.ExceptWorkArea:
                    return FolderToSync.Workarea;
                case FileSyncFilter.CustomFolder:
                    return FolderToSync.Custom;
                default:
                    return null;
            }
        }

        /// <summary>Adds the changes the sync results skipped to the folder's entry of the lookup.</summary>
        internal static void CollectSkippedSyncChanges(
            FolderToSync folder,
            Dictionary<FolderToSync, FileSyncStatusInfoList> skippedChangeListLookUp,
            ISyncProfileActions profileActions,
            List<FileSyncResult> results)
        {
            if (skippedChangeListLookUp == null)
            {
                return;
            }

            FileSyncStatusInfoList skippedChanges = FileSyncResult.GetAllSkippedChanges(results);
            if (skippedChanges == null || skippedChanges.Count == 0)
            {
                return;
            }

            FileSyncStatusInfoList list;
            if (!skippedChangeListLookUp.TryGetValue(folder, out list))
            {
                skippedChangeListLookUp[folder] = skippedChanges;
            }
            else
            {
                list.AddRange(skippedChanges);
            }
        }

        /// <summary>
        /// Syncs again each folder that had skipped changes, up to the configured number of
        /// retries (FileSyncFailureMaxRetries) with a pause before each.
        /// </summary>
        internal static void RetrySyncForSkippedFiles(
            ISyncProfileActions profileActions,
            SiteConfigurationData remoteSiteConfigData,
            SiteConfigurationData siteConfigData,
            Dictionary<FolderToSync, FileSyncStatusInfoList> skippedChangeListLookUp)
        {
            if (skippedChangeListLookUp == null || skippedChangeListLookUp.Count == 0)
            {
                return;
            }

            SyncProfileActions syncParamsCopy = new SyncProfileActions(profileActions);
            foreach (FolderToSync folder in new List<FolderToSync>(skippedChangeListLookUp.Keys))
            {
                syncParamsCopy.RequestState.SkippedFileCurrentRetries = 0;
                Dictionary<FolderToSync, FileSyncStatusInfoList> folderSkippedChanges = new Dictionary<FolderToSync, FileSyncStatusInfoList>();
                while (syncParamsCopy.RequestState.SkippedFileCurrentRetries < CommonConfig.FileSyncFailureMaxRetries())
                {
                    SkippedFileSyncRetryHelper.SleepAndIncrementRetryCount(syncParamsCopy);
                    folderSkippedChanges.Clear();
                    StatisticsBasedFileSyncRetryManager.ExecuteFolderSync(folder, remoteSiteConfigData, syncParamsCopy,
                        folderSkippedChanges, siteConfigData, new SyncOperationParams(), resetFileSyncRetryCounter: false);
                    if (folderSkippedChanges.Count == 0)
                    {
                        break;
                    }
                }
            }
        }

        /// <summary>The pause and count of the skipped-file retries.</summary>
        internal static class SkippedFileSyncRetryHelper
        {
            /// <summary>The pause before a retry, in milliseconds.</summary>
            internal const int RetryPause = 5000;

            internal static void SleepAndIncrementRetryCount(ISyncProfileActions profileActions)
            {
                Thread.Sleep(RetryPause);
                profileActions.RequestState.SkippedFileCurrentRetries++;
            }
        }
    }
}
