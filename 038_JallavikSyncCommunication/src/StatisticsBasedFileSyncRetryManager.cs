using System;
using System.Collections.Generic;

namespace Jallavik.Sync.Communication
{
    using Jallavik.FileSync.Common;
    using Jallavik.FileSync.Framework;
    
    /// <summary>
    /// Retries a folder sync while its results report failed changes, re-entering through
    /// ExecuteFolderSync and RecursivelyExecuteFolderSync until the shared retry counter reaches
    /// the configured maximum.
    /// </summary>
    internal class StatisticsBasedFileSyncRetryManager
    {
        #region SetRecursiveSyncPropertyValue

        /// <summary>
        /// Sets the property that determines if sync will be recursive or not.Also make sure folder to sync qualifies as recursive.
        /// </summary>
        /// <param name="executionParams"></param>
        /// <param name="syncParamsCopy"></param>
        /// <param name="recursive"></param>
        /// <param name="folder"></param>
        private static void SetRecursiveSyncPropertyValue(
            SyncOperationParams executionParams,
            SyncProfileActions syncParamsCopy,
            bool recursive,
            FolderToSync folder)
        {
            // Preserve original recursive setting of FolderToSync in ExecutionParams
            if (executionParams.FoldersConfiguredForRecursiveSync != null
                && executionParams.FoldersConfiguredForRecursiveSync.Count > 0
                && executionParams.FoldersConfiguredForRecursiveSync.Contains(folder))
            {
                // Only folders listed in FoldersConfiguredForRecursiveSync have their flag
                // changed, so other folders keep whatever Recursive value the copy already holds.
                syncParamsCopy.Recursive = recursive;
            }
        }

        #endregion SetRecursiveSyncPropertyValue

        #region InternalHandleChangeListWithFileStatistics

        private static List<FileSyncResult> InternalExecuteFolderSync(
            FolderToSync folder,
            SiteConfigurationData remoteSiteConfigData,
            SyncProfileActions syncParamsCopy,
            Dictionary<FolderToSync, FileSyncStatusInfoList> skippedChangeListLookUp,
            SiteConfigurationData siteConfigData,
            SyncOperationParams executionParams)
        {
            // Recursion is forced on for the sync and switched back off in the finally block, so
            // the copy is left non-recursive even when SyncFiles throws.
            SetRecursiveSyncPropertyValue(executionParams, syncParamsCopy, recursive: true, folder: folder);
            List<FileSyncResult> localRetryFailedChanges = new List<FileSyncResult>();
            try
            {
                DebugWriter.WriteLine(SubArea.FileSync, $"---------- Going to Sync {folder} ----------");
                // ************* 
                // At this point, we have the full list of changed files that require synchronization. We then
                // iterate through this list and synchronize the files one by one.
                // ************* 
                localRetryFailedChanges.AddRange(SyncFiles(siteConfigData, remoteSiteConfigData,
                    syncParamsCopy, folder, dependencyLinks: null));
                DebugWriter.WriteLine(SubArea.FileSync,
                    $"---------- Completed SyncFiles() for {folder} ----------");
            }
            finally
            {
                // Restore recursive setting of FolderToSync in ExecutionParams
                SetRecursiveSyncPropertyValue(executionParams, syncParamsCopy, recursive: false, folder: folder);
            }
            // Skipped changes are collected after the finally block, so an exception from
            // SyncFiles propagates without recording anything for this folder.
            FileSyncRetryProcessManager.CollectSkippedSyncChanges(folder, skippedChangeListLookUp, syncParamsCopy, localRetryFailedChanges);

            return localRetryFailedChanges;
        }

        private static List<FileSyncResult> SyncFiles(
            SiteConfigurationData siteConfigData,
            SiteConfigurationData remoteSiteConfigData,
            ISyncProfileActions syncParams,
            FolderToSync folderToSync,
            List<ContentDependencyLink> dependencyLinks = null)
        {
            return WebSiteFolderSyncHelper.SyncFiles(siteConfigData, remoteSiteConfigData,
                syncParams, folderToSync, dependencyLinks);
        }

        /// <summary>
        /// Runs one sync pass and returns its results unchanged when changes were skipped or when
        /// nothing failed. Only failures with no skipped changes lead into the retry path.
        /// </summary>
        internal static List<FileSyncResult> ExecuteFolderSync(
            FolderToSync folder,
            SiteConfigurationData remoteSiteConfigData,
            SyncProfileActions syncParamsCopy,
            Dictionary<FolderToSync, FileSyncStatusInfoList> skippedChangeListLookUp,
            SiteConfigurationData siteConfigData,
            SyncOperationParams executionParams,
            bool resetFileSyncRetryCounter)
        {
            // Method informs Dstop that we have entered a method. This is used to evaluate the call stack for the filesync retry mechanism.
            Jallavik.FileSync.Common.DebugWriter.MarkMethodEntry();
            List<FileSyncResult> localRetryFailedChanges = InternalExecuteFolderSync(folder, remoteSiteConfigData,
                syncParamsCopy, skippedChangeListLookUp, siteConfigData,
                executionParams);

            // Evaluate if the synchronization process encountered failures resulting from locked files.
            FileSyncStatusInfoList skippedChangeList = FileSyncResult.GetAllSkippedChanges(localRetryFailedChanges);

            // Any skipped change returns here before the failure check, so a pass that both
            // skipped and failed changes is not retried from this method.
            if (skippedChangeList != null && skippedChangeList.Count > 0)
            {
                return localRetryFailedChanges;
            }

            if (!SyncFailed(localRetryFailedChanges))
            {
                return localRetryFailedChanges;
            }

            // Top-level callers pass true so each folder starts with a fresh retry count. The
            // recursive path passes false so the count keeps growing across nested attempts.
            if (resetFileSyncRetryCounter)
            {
                syncParamsCopy.RequestState.SkippedFileCurrentRetries = 0;
            }
            if (syncParamsCopy.RequestState.SkippedFileCurrentRetries == CommonConfig.FileSyncFailureMaxRetries())
            {
                return localRetryFailedChanges;
            }
            // if synchronizatio failed and no locked files are found or we are below the limit then make another attempt at synchronizing.
            // Possibility exists, that we might end up having a wicked recursion scenario in a failure attempt.
            return RecursivelyExecuteFolderSync(folder, remoteSiteConfigData, syncParamsCopy, skippedChangeListLookUp,
                siteConfigData, executionParams);
        }

        /// <summary>
        /// Returns true when any local or remote session statistic reports failed changes. An empty
        /// result list counts as success.
        /// </summary>
        private static bool SyncFailed(List<FileSyncResult> results)
        {

            // If any changes have failed for local sessions, then we need to retry that changelist.
            if (FileSyncFailureDetectionHelper.DidLocalFileSyncFail(results))
            {
                return true;
            }

            // If any changes have failed for remote sessions, then we need to retry that changelist.
            if (FileSyncFailureDetectionHelper.DidRemoteFileSyncFail(results))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Each call drops this folder's skipped entries, sleeps, bumps the counter and runs a fresh
        /// pass. It calls itself again while failures or skipped changes remain.
        /// </summary>
        internal static List<FileSyncResult> RecursivelyExecuteFolderSync(
            FolderToSync folder,
            SiteConfigurationData remoteSiteConfigData,
            SyncProfileActions syncParamsCopy,
            Dictionary<FolderToSync, FileSyncStatusInfoList> skippedChangeListLookUp,
            SiteConfigurationData siteConfigData,
            SyncOperationParams executionParams)
        {
            // Method informs Dstop that we have entered a method. This is used to evaluate the call stack for the filesync retry mechanism.
            Jallavik.FileSync.Common.DebugWriter.MarkMethodEntry();

            List<FileSyncResult> localRetryFailedChanges = new List<FileSyncResult>();

            // Check if maximum tries have reached
            if (syncParamsCopy.RequestState.SkippedFileCurrentRetries == CommonConfig.FileSyncFailureMaxRetries())
            {
                DebugWriter.WriteLine(SubArea.FileSync, "Exiting as max skip file retry count has been reached.");
                return localRetryFailedChanges;
            }

            if (skippedChangeListLookUp != null)
            {
                // This folder's entries from the previous attempt are dropped so that the lookup only
                // describes the latest pass.
                skippedChangeListLookUp.Remove(folder);
            }
            
            // The increment has to happen before the nested pass, otherwise the equality check
            // above would never be reached and the recursion would not end.
            FileSyncRetryProcessManager.SkippedFileSyncRetryHelper.SleepAndIncrementRetryCount(syncParamsCopy);

            localRetryFailedChanges.AddRange(
                ExecuteFolderSync(folder, remoteSiteConfigData, syncParamsCopy, skippedChangeListLookUp,
                    siteConfigData, executionParams, resetFileSyncRetryCounter: false));

            // Evaluate if the synchronization process encountered failures resulting from locked files.
            FileSyncStatusInfoList skippedChangeList = FileSyncResult.GetAllSkippedChanges(localRetryFailedChanges);

            // If skipped files or failures were found, then call the method recursively. 
            if ((SyncFailed(localRetryFailedChanges) || (skippedChangeList != null && skippedChangeList.Count > 0))
                && syncParamsCopy.RequestState.SkippedFileCurrentRetries != CommonConfig.FileSyncFailureMaxRetries())
            {
                // Results of the failed attempt are thrown away, so the caller only sees the
                // results of the last attempt.
                localRetryFailedChanges.Clear();
                localRetryFailedChanges.AddRange(
                    RecursivelyExecuteFolderSync(folder, remoteSiteConfigData, syncParamsCopy, skippedChangeListLookUp,
                        siteConfigData, executionParams));

            }
            return localRetryFailedChanges;
        }

        #endregion InternalHandleChangeListWithFileStatistics
    }
}
