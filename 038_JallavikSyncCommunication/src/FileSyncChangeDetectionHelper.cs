/*
 * Temporarily widens a sync profile's shared scope filter before a sync and narrows it again
 * afterwards. DetectFileChangesAndApplySyncFilter lists all local files and all remote files, then
 * asks DetectChangesHelper for either included file names or excluded folders. It appends those
 * entries, lower-cased and de-duplicated, to the matching list on the profile's ScopeFilter, and
 * returns the response. The caller is expected to hand that same response to
 * CleanupAfterSynchronize once the sync is done, so that the same number of matching entries is
 * taken back out. Both directions lock the list they touch.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Jallavik.FileSync.Common;
using Jallavik.Sync.SyncServices;
using System.Linq;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// Helper class for processing included file name filters and excluded sub directory filters
    /// </summary>
    internal static class FileSyncChangeDetectionHelper
    {

        #region DetectFileChangesAndApplySyncFilter

        internal static DetectChangesHelper.ChangeResponse DetectFileChangesAndApplySyncFilter(
            string localFilePath,
            string remoteFilePath,
            ISyncProfileActions syncParams,
            FilterOptions options)
        {
           
            // With no filter requested nothing is listed or added, and the null result makes
            // CleanupAfterSynchronize return immediately.
            if (options == FilterOptions.None)
            {
                return null;
            }


            // Local list needed to be accumulate new inclusive filter entries
            DebugWriter.WriteLine(SubArea.JallavikSync, "Getting list of all local files.");
            // Recursively collects every file under the local root; DirectoryInfo.GetFiles throws
            // if the folder does not exist.
            FileInfo[] localFiles =
                new DirectoryInfo(localFilePath).GetFiles("*.*", SearchOption.AllDirectories);
            DebugWriter.WriteLine(SubArea.JallavikSync, $"Found {localFiles.Length} local files.");


            List<CachedFileInfo> remoteFiles = null;

            // The derived service URL decides below whether the remote listing runs in-process,
            // and it is the endpoint used when it does not.
            string wcfUrl = ServerUrlParser.GetSiteCommServiceUrl(syncParams.RemoteUrl);


            // Need to handle requests that should be serviced locally, or else they will block
            // outgoing WCF bandwidth.

            DebugWriter.WriteLine(SubArea.JallavikSync, "Getting list of all remote files.");
            if (EnvironmentHelper.IsLocalServerCall(wcfUrl))
            {
                remoteFiles =
                    new SiteCommunicationService().GetAllFileInfo(remoteFilePath, "*.*", SearchOption.AllDirectories);
            }
            else
            {
                // For a non-local server the remote file list is requested through
                // PagedServerCallhelper against the service URL.
                remoteFiles = PagedServerCallhelper.GetRemoteFileInfo(remoteFilePath, wcfUrl,
                     SearchOption.AllDirectories);
            }

            DebugWriter.WriteLine(SubArea.JallavikSync, $"Found {remoteFiles.Count} remote files.");

            DetectChangesHelper.ChangeResponse changeDetectionResponse = null;
            // Only one filter kind is applied per call; the option chooses both the
            // DetectChangesHelper query and which shared list grows.
            if (options == FilterOptions.FileInclusionFilter)
            {
                changeDetectionResponse = DetectChangesHelper.GetIncludedFiles(localFilePath,
                    remoteFilePath,
                    localFiles, remoteFiles, syncParams.ScopeFilter, syncParams);

                // An empty or missing result adds nothing, leaving the shared filter exactly as it
                // was.
                if (changeDetectionResponse.IncludedFiles != null && changeDetectionResponse.IncludedFiles.Count > 0)
                {
                    // The filter list is shared across concurrent syncs, so additions happen under
                    // the filter's own lock. Removal in CleanupAfterSynchronize takes the same
                    // lock.
                    lock (syncParams.ScopeFilter.FileNameIncludesSyncLock)
                    {
                        // De-duplication covers this batch only; a name already present from
                        // another sync is appended again, which is why cleanup removes just one
                        // match per entry.
                        syncParams.ScopeFilter.FileNameIncludes.AddRange(changeDetectionResponse.IncludedFiles
                            .Select(p => p.ToLower()).Distinct().ToList());

                    }
                }

                // The caller passes this response to CleanupAfterSynchronize after syncing to
                // withdraw the entries just added.
                return changeDetectionResponse;
            }


            if (options == FilterOptions.FolderExclusionFilter)
            {
                // The exclusion query also receives the union of local and remote folder paths,
                // which includes folders holding no files.
                var allServerFolders = GetAllFolderPaths(localFilePath, remoteFilePath, wcfUrl);

                changeDetectionResponse = DetectChangesHelper.GetExcludedFolders(localFilePath, remoteFilePath, localFiles, remoteFiles, syncParams.ScopeFilter, syncParams, allServerFolders);
                if (changeDetectionResponse.ExcludedFolders != null && changeDetectionResponse.ExcludedFolders.Count > 0)
                {
                    lock (syncParams.ScopeFilter.SubdirectoryExcludesSyncLock)
                    {
                        // Same pattern as the inclusion branch: lower-cased, batch-distinct
                        // entries appended under the list's own lock.
                        syncParams.ScopeFilter.SubdirectoryExcludes.AddRange(changeDetectionResponse.ExcludedFolders
                            .Select(p => p.ToLower()).Distinct().ToList());
                    }
                }

                return changeDetectionResponse;

            }
            // Reached only for an option value outside the three defined members.
            return null;
        }

        /// <summary>
        /// Merges local and remote folder full names into one lower-cased list; for example, local
        /// C:\site\a with remote C:\site\A and C:\site\b gives c:\site\a and c:\site\b.
        /// </summary>
        private static List<string> GetAllFolderPaths( 
            string localFilePath, 
            string remoteFilePath, 
            string wcfUrl)
        {
            // Lists every subfolder under the local root, including empty ones.
            DirectoryInfo[] localFolders =
                new DirectoryInfo(localFilePath).GetDirectories("*.*", SearchOption.AllDirectories);

            DebugWriter.WriteLine(SubArea.JallavikSync, $"Found {localFolders.Length} local folders.");
            DirectoryInfo[] remoteFolders = null;

            DebugWriter.WriteLine(SubArea.JallavikSync, "Getting list of all remote folders.");
            if (EnvironmentHelper.IsLocalServerCall(wcfUrl))
            {
                remoteFolders =
                    new SiteCommunicationService().GetAllSubDirectories(remoteFilePath, SearchOption.AllDirectories);
            }
            else
            {
                // Non-local servers return their folders through SiteCommServiceHelper, and the
                // result is turned into an array so both branches share one type.
                var remoteFolderList =
                    SiteCommServiceHelper.GetRemoteSubFolders(remoteFilePath, wcfUrl, SearchOption.AllDirectories);

                remoteFolders = remoteFolderList.ToArray();

            }

            DebugWriter.WriteLine(SubArea.JallavikSync, $"Found {remoteFolders.Length} remote folders.");

            // Local folders seed the list in listing order; remote folders are appended only when
            // their lower-cased name is not yet present.
            var allServerFolders = localFolders.Select(p => p.FullName.ToLower()).ToList();

            for (var cntr = 0; cntr < remoteFolders.Length; cntr++)
                {
                    // Contains scans the list linearly and compares ordinally, which works here
                    // because both sides are already lower-cased.
                    if (!allServerFolders.Contains(remoteFolders[cntr].FullName.ToLower()))
                    {
                        allServerFolders.Add(remoteFolders[cntr].FullName.ToLower());
                    }
                }

            return allServerFolders;
        }
        #endregion DetectFileChangesAndApplySyncFilter

        #region CleanupAfterSynchronize

        /// <summary>
        /// Reverses the additions made by DetectFileChangesAndApplySyncFilter, using the response
        /// that call returned.
        /// </summary>
        internal static void CleanupAfterSynchronize(ISyncProfileActions syncParams,
            DetectChangesHelper.ChangeResponse changeDetectionResponse)
        {
            // A null response comes from the None option or an unknown option, so there is nothing
            // to remove.
            if (changeDetectionResponse == null)
            {
                return;
            }

            if (changeDetectionResponse.ExcludedFolders != null && changeDetectionResponse.ExcludedFolders.Count > 0)
            {
                // The entries are taken as they were added: lower-cased and de-duplicated.
                var excludedFolders = changeDetectionResponse.ExcludedFolders.Select(p => p.ToLower()).Distinct().ToList();
                lock (syncParams.ScopeFilter.SubdirectoryExcludesSyncLock)
                {
                    for (int cntr = 0; cntr < excludedFolders.Count; cntr++)
                    {
                        // Only one equal entry is removed, so an entry with the same value that
                        // was added by another sync sharing the filter stays.
                        int index = syncParams.ScopeFilter.SubdirectoryExcludes.FindIndex(p => String.Compare(p,
                            excludedFolders[cntr], StringComparison.CurrentCultureIgnoreCase) == 0);
                        // A missing entry, for example one already removed by another cleanup, is
                        // skipped silently.
                        if (index >= 0)
                        {
                            syncParams.ScopeFilter.SubdirectoryExcludes.RemoveAt(index);
                        }
                    }
                }
            }

            // Included file names are added to the filter only by the file inclusion filter; a
            // folder exclusion response lists them too, but they were never added.
            if (changeDetectionResponse.ChangeType == DetectChangesHelper.ResponseType.IncludedFiles &&
                changeDetectionResponse.IncludedFiles != null && changeDetectionResponse.IncludedFiles.Count > 0)
            {
                // The removal list is built the same way as the added entries, so each added value
                // is looked up once.
                var includedFiles = changeDetectionResponse.IncludedFiles.Select(p => p.ToLower()).Distinct().ToList();
                lock (syncParams.ScopeFilter.FileNameIncludesSyncLock)
                {
                    for (int cntr = 0; cntr < includedFiles.Count; cntr++)
                    {
                        int index = syncParams.ScopeFilter.FileNameIncludes.FindIndex(
                            p => String.Compare(p, includedFiles[cntr],
                                StringComparison.CurrentCultureIgnoreCase) == 0);
                        if (index >= 0)
                        {
                            syncParams.ScopeFilter.FileNameIncludes.RemoveAt(index);
                        }
                    }
                }
            }
        }

        #endregion CleanupAfterSynchronize

        /// <summary>
        /// Tells DetectFileChangesAndApplySyncFilter which shared filter list, if any, to extend.
        /// </summary>
        internal enum FilterOptions
        {
            None = 0,
            FileInclusionFilter = 1,
            FolderExclusionFilter = 2
        }
    }
}
