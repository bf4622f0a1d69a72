/*
 * Builds a hash index for one site's files in phases. IndexSite lists every file under the site's
 * physical path. It keeps only files whose extension is not excluded, whose name has no ".1.", and
 * whose persistent state exists but does not yet record the name, sorted largest first. The list
 * then passes through IndexFolder for a fixed series of folders: asset library, asset location,
 * private assets, uploaded files, uploaded images, workarea and finally the site root. Each call
 * indexes the files under its folder and returns the rest, so a file is handled by the first
 * folder that contains it. Between phases the code waits while the service reports it is too busy.
 */
using System;
using System.Diagnostics;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Jallavik.FileSync.Common;
using DataConfiguration = Jallavik.FileSync.Common.DataConfiguration;
using Jallavik.WindowsServices.Common;
using System.Threading;
using Jallavik.Sync.Framework;
using Jallavik.Sync.Communication;

namespace Jallavik.WindowsServices.Core
{
    internal static class SiteIndexer
    {
        private static object _persistentEWSStorageSaveStateSyncLock = new object();

        internal static void IndexSite(DataConfiguration.SiteInformation siteInfo, bool firstSite)
        {
            ConsoleWriter.WriteLine("startup", string.Format("Going to Index '{0}' for hash code based file sync.", siteInfo.SitePhysicalPath));
            try
            {
                // The whole tree is enumerated up front. An exception here skips straight to the
                // finally block, so completion is still logged although nothing was indexed.
                var files = new DirectoryInfo(siteInfo.SitePhysicalPath).GetFiles("*.*", SearchOption.AllDirectories);

                // Waits in steps of 60 * 1000 * 3 = 180000 ms (three minutes) until the service is
                // no longer too busy; there is no upper bound on the total wait.
                while (ServiceSyncStatus.TooBusyForSiteIndexing())
                {
                    Thread.Sleep(60 * 1000 * 3);
                }

                // Entries are split on commas and lowercased but not trimmed. They are compared
                // with Path.GetExtension, which includes the leading dot, so an entry matches only
                // when written like ".log" with no surrounding spaces.
                List<string> syncExcludedFiles = new List<string>(CommonConfig.FileExtensionsExcludedFromFileSync().Split(','));
                syncExcludedFiles = syncExcludedFiles.Select(p => p.ToLower()).ToList();
                
                // A file is kept only when GetState returns a state that does not already contain
                // its name, so both files with no state and already-indexed files are dropped. For
                // example, "a.1.txt" is always dropped by the ".1." test.
                var syncIncludedFiles = files.AsParallel().Where(p => !syncExcludedFiles.Contains(Path.GetExtension(p.Name).ToLower()) && p.Name.IndexOf(".1.") == -1 && PersistentFileHashStorage.GetState(p.FullName) != null && !PersistentFileHashStorage.GetState(p.FullName).ContainsFileName(p.Name))
                    .OrderByDescending(p => p.Length).ToList();

                while (ServiceSyncStatus.TooBusyForSiteIndexing())
                {
                    Thread.Sleep(60 * 1000 * 3);
                }

                // The five-minute pause happens only for the first site of a run. Both branches
                // sleep the same 300000 ms and differ only in the logged message.
                if (firstSite)
                {
                    if (CommonConfig.GetLoadBalancingEnabledFlag()
                        || CommonConfig.GetAssetsLoadBalancingEnabledFlag()
                        || CommonConfig.GetLibraryLoadBalancingEnabledFlag())
                    {
                        ConsoleWriter.WriteLine("startup", "Going to sleep for 5 minutes, as LB is enabled on this server...");
                        Thread.Sleep(5 * 60 * 1000); //Sleep for 5 minutes
                    }
                    else
                    {
                        ConsoleWriter.WriteLine("startup", "Going to sleep for 5 minutes...");
                        Thread.Sleep(5*60*1000); //Sleep for 5 minutes
                    }
                }

                List<FileInfo> remainingSyncIncludedFiles = new List<FileInfo>();

                ConsoleWriter.WriteLine("startup", string.Format("remainingSyncIncludedFiles Count is {0}", syncIncludedFiles.Count));
                // Each phase removes the files it matched, so phase order decides ownership. For
                // example, if the asset library phase matches 300 of 2500 files, the asset
                // location phase receives the remaining 2200.
                remainingSyncIncludedFiles = IndexFolder(syncIncludedFiles, siteInfo.AssetLibraryPath);
                
                while (ServiceSyncStatus.TooBusyForSiteIndexing())
                {
                    Thread.Sleep(60 * 1000 * 3);
                }

                ConsoleWriter.WriteLine("startup", string.Format("remainingSyncIncludedFiles Count is {0}", remainingSyncIncludedFiles.Count));
                remainingSyncIncludedFiles = IndexFolder(remainingSyncIncludedFiles, siteInfo.AssetLocation);
                
                while (ServiceSyncStatus.TooBusyForSiteIndexing())
                {
                    Thread.Sleep(60 * 1000 * 3);
                }

                ConsoleWriter.WriteLine("startup", string.Format("remainingSyncIncludedFiles Count is {0}", remainingSyncIncludedFiles.Count));
                remainingSyncIncludedFiles = IndexFolder(remainingSyncIncludedFiles, siteInfo.PrivateAssetLocation);
                
                while (ServiceSyncStatus.TooBusyForSiteIndexing())
                {
                    Thread.Sleep(60 * 1000 * 3);
                }

                ConsoleWriter.WriteLine("startup", string.Format("remainingSyncIncludedFiles Count is {0}", remainingSyncIncludedFiles.Count));
                remainingSyncIncludedFiles = IndexFolder(remainingSyncIncludedFiles, siteInfo.UploadedFilesLocation);

                while (ServiceSyncStatus.TooBusyForSiteIndexing())
                {
                    Thread.Sleep(60 * 1000 * 3);
                }

                ConsoleWriter.WriteLine("startup", string.Format("remainingSyncIncludedFiles Count is {0}", remainingSyncIncludedFiles.Count));
                remainingSyncIncludedFiles = IndexFolder(remainingSyncIncludedFiles, siteInfo.UploadedImagesPath);

                while (ServiceSyncStatus.TooBusyForSiteIndexing())
                {
                    Thread.Sleep(60 * 1000 * 3);
                }

                ConsoleWriter.WriteLine("startup", string.Format("remainingSyncIncludedFiles Count is {0}", remainingSyncIncludedFiles.Count));
                // Only the workarea phase passes exclusion lists, and they take effect only when
                // the list holds more than 2000 files, because IndexSmallerFolder ignores them.
                remainingSyncIncludedFiles = IndexFolder(remainingSyncIncludedFiles, siteInfo.WorkareaPath, FileSyncOrchestrationManager.GetWorkareaFileSyncDefaultExcludedExtensions(), FileSyncOrchestrationManager.GetWorkareaFileSyncDefaultExcludedFolders());

                while (ServiceSyncStatus.TooBusyForSiteIndexing())
                {
                    Thread.Sleep(60 * 1000 * 3);
                }

                ConsoleWriter.WriteLine("startup", string.Format("remainingSyncIncludedFiles Count is {0}", remainingSyncIncludedFiles.Count));
                // The site root runs last so that files under none of the earlier folders can
                // still be indexed; the returned remainder is not used further.
                remainingSyncIncludedFiles = IndexFolder(remainingSyncIncludedFiles, siteInfo.SitePhysicalPath);
                
            }
            finally
            {
                // The finally block logs completion and writes an event log entry even when
                // indexing threw; the exception still propagates to the caller.
                ConsoleWriter.WriteLine("startup", string.Format("Completed Indexing '{0}' for hash code based file sync.", siteInfo.SitePhysicalPath));
                JallavikL4EventLogger.Write(string.Format("Completed Indexing '{0}' for hash-code based file sync.", siteInfo.SitePhysicalPath), EventLogEntryType.Information);                
            }
        }

        /// <summary>
        /// The choice depends on the size of the whole remaining list, not on how many files lie
        /// under selectedFolderPath. For example, 2500 remaining files with only 10 under the
        /// folder still take the batched path.
        /// </summary>
        private static List<FileInfo> IndexFolder(List<FileInfo> syncIncludedFiles, string selectedFolderPath, List<string> excludedExtensions = null, List<string> excludedFolders = null)
        {
            if (syncIncludedFiles.Count > 2000)
            {
                return IndexLargerFolder(syncIncludedFiles, selectedFolderPath, excludedExtensions, excludedFolders);
            }
            else
            {
                return IndexSmallerFolder(syncIncludedFiles, selectedFolderPath);
            }
        }

        private static List<FileInfo> IndexLargerFolder(List<FileInfo> syncIncludedFiles, string selectedFolderPath, List<string> excludedExtensions = null, List<string> excludedFolders = null)
        {            
            // A null, empty or missing folder returns the input list unchanged, so the next phase
            // sees the same files.
            if (!string.IsNullOrEmpty(selectedFolderPath) && Directory.Exists(selectedFolderPath))
            {
                ConsoleWriter.WriteLine("startup", string.Format("Going to Index '{0}' for hash code based file sync.", selectedFolderPath));

                // Matching is a case-insensitive substring search, so the folder may appear
                // anywhere in the path. For example, "C:\site\img" also matches files under
                // "C:\site\images".
                List<FileInfo> files = syncIncludedFiles.AsParallel().Where(p => p.FullName.ToLower().IndexOf(selectedFolderPath.ToLower()) > -1).ToList();

                if (files != null && files.Count > 0)
                {
                    #region Add File Extension and Folder Exclusions to Files List
                    // applyExclusions records whether either exclusion filter produced
                    // remainingFiles.
                    bool applyExclusions = false;
                    List<FileInfo> remainingFiles = new List<FileInfo>();

                    if (excludedExtensions != null)
                    {                        
                        // Only the file's extension is lowercased, so excluded extensions must be
                        // given in lowercase with the leading dot.
                        remainingFiles = files.AsParallel().Where(p => !excludedExtensions.Contains(Path.GetExtension(p.Name).ToLower())).OrderByDescending(p => p.Length).ToList();
                        applyExclusions = true;
                    }

                    if (excludedFolders != null)
                    {
                        if (applyExclusions)
                        {
                            // A folder exclusion matches a whole path segment wrapped in
                            // backslashes, compared case-insensitively. For example, "bin"
                            // excludes "C:\site\bin\x.dll" but not "C:\site\binaries\x.dll".
                            remainingFiles = remainingFiles.AsParallel().Where(p => !excludedFolders.Exists(ef => p.FullName.ToLower().IndexOf("\\" + ef.ToLower() + "\\") > -1)).OrderByDescending(p => p.Length).ToList();
                        }
                        else
                        {
                            remainingFiles = files.AsParallel().Where(p => !excludedFolders.Exists(ef => p.FullName.ToLower().IndexOf("\\" + ef.ToLower() + "\\") > -1)).OrderByDescending(p => p.Length).ToList();
                        }

                        applyExclusions = true;
                    }

                    if (!applyExclusions)
                    {
                        remainingFiles = files;
                    }
                    #endregion

                    while (remainingFiles.Count > 0)
                    {
                        // Each pass re-sorts and takes the 1000 largest remaining files. For
                        // example, 2500 files run as batches of 1000, 1000 and 500.
                        var batch = remainingFiles.AsParallel().OrderByDescending(p => p.Length).Take(1000).ToList();
                        SiteFileIndexer.IndexSiteFiles(batch);
                        // Removal compares full paths exactly, which works because the batch holds
                        // entries from this same list.
                        remainingFiles.RemoveAll(f => batch.AsParallel().FirstOrDefault(p => p.FullName == f.FullName) != null);

                        // After each batch the loop pauses one minute if the service is idle.
                        // Otherwise it waits in three-minute steps until the service is no longer
                        // too busy.
                        if (!ServiceSyncStatus.TooBusyForSiteIndexing())
                        {
                            Thread.Sleep(60 * 1000);
                        }
                        else
                        {
                            while (ServiceSyncStatus.TooBusyForSiteIndexing())
                            {
                                Thread.Sleep(60 * 1000 * 3);
                            }
                        }
                    }

                    // The remainder leaves out every file that matched the folder, including files
                    // dropped by the exclusions, so later phases do not index them either. Path
                    // comparison ignores case.
                    return syncIncludedFiles.AsParallel().Where(p => !files.Exists(w => string.Compare(p.FullName, w.FullName, true) == 0)).OrderByDescending(p => p.Length).ToList();
                }

                // This message is written only when no file lies under the folder; a folder that
                // was indexed returns before reaching it.
                ConsoleWriter.WriteLine("startup", string.Format("Finished Indexing '{0}' for hash code based file sync.", selectedFolderPath));
            }

            return syncIncludedFiles;
        }

        private static List<FileInfo> IndexSmallerFolder(List<FileInfo> syncIncludedFiles, string selectedFolderPath)
        {
            if (!string.IsNullOrEmpty(selectedFolderPath) && Directory.Exists(selectedFolderPath))
            {
                ConsoleWriter.WriteLine("startup", string.Format("Going to Index '{0}' for hash code based file sync.", selectedFolderPath));

                // Uses the same substring match as the larger case. All matches then go to
                // SiteFileIndexer in one call, largest first, with no busy check or pause.
                List<FileInfo> files = syncIncludedFiles.AsParallel().Where(p => p.FullName.ToLower().IndexOf(selectedFolderPath.ToLower()) > -1).OrderByDescending(p => p.Length).ToList();

                if (files != null && files.Count > 0)
                {
                    SiteFileIndexer.IndexSiteFiles(files);                    
                    return syncIncludedFiles.AsParallel().Where(p => !files.Exists(w => string.Compare(p.FullName, w.FullName, true) == 0)).OrderByDescending(p => p.Length).ToList();
                }
                else
                {
                    ConsoleWriter.WriteLine("startup", string.Format("Finished Indexing '{0}' for hash code based file sync.", selectedFolderPath));
                }
            }

            return syncIncludedFiles;
        }
    }
}
