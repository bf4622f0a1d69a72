/*
 * Maps a FolderToSync value to a matching pair of local and remote root folders taken from two
 * site configurations, then hands each pair to a file-sync orchestrator. When dependency links are
 * given, the root pair can be narrowed. The narrowed folder is the deepest folder prefix that
 * every linked folder shares. It is then walked back up one segment at a time until it exists on
 * the sides the sync direction needs. If narrowing fails, the whole root is synced. For Custom,
 * each distinct link FolderName under the site path gets its own sync. Remote existence checks
 * call the site communication service in-process for a local address and over a channel otherwise.
 */
namespace Jallavik.Sync.Communication
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Text;
    using Jallavik.FileSync.Common;
    using Jallavik.FileSync.Framework;
    using Jallavik.Sync.SyncServices;

    public static class WebSiteFolderSyncHelper
    {
        /// <summary>
        /// Returns one result per root folder, or one per custom folder name for Custom. A
        /// FolderToSync value with no case returns an empty list.
        /// </summary>
        public static List<FileSyncResult> SyncFiles(SiteConfigurationData siteConfigData, SiteConfigurationData remoteSiteConfigData, ISyncProfileActions syncParams, FolderToSync folderToSync, List<ContentDependencyLink> dependencyLinks = null)
        {
            var fileSyncResult = new List<FileSyncResult>();

            try
            {
                {
                    DebugWriter.WriteLine($"Entered.");

                    switch (folderToSync)
                    {
                        case FolderToSync.Assets:
                            fileSyncResult.Add(
                                HandleRootFolderBasedSync(siteConfigData.AssetsPath, remoteSiteConfigData.AssetsPath, syncParams, folderToSync, dependencyLinks));
                            break;

                        case FolderToSync.SitePath:
                            fileSyncResult.Add(
                                HandleRootFolderBasedSync(siteConfigData.SitePath, remoteSiteConfigData.SitePath, syncParams, folderToSync, dependencyLinks));
                            break;

                        case FolderToSync.UploadedFiles:
                            remoteSiteConfigData.UploadedFilesPath = remoteSiteConfigData.UploadedFilesPath.TrimEnd('\\') + @"\";
                            siteConfigData.UploadedFilesPath = siteConfigData.UploadedFilesPath.TrimEnd('\\') + @"\";
                            fileSyncResult.Add(HandleRootFolderBasedSync(siteConfigData.UploadedFilesPath, remoteSiteConfigData.UploadedFilesPath, syncParams, folderToSync, dependencyLinks));
                            break;

                        case FolderToSync.UploadedImages:
                            remoteSiteConfigData.UploadedImagesPath = remoteSiteConfigData.UploadedImagesPath.TrimEnd('\\') + @"\";
                            siteConfigData.UploadedImagesPath = siteConfigData.UploadedImagesPath.TrimEnd('\\') + @"\";
                            fileSyncResult.Add(
                                HandleRootFolderBasedSync(siteConfigData.UploadedImagesPath, remoteSiteConfigData.UploadedImagesPath, syncParams, folderToSync, dependencyLinks));
                            break;

                        case FolderToSync.Workarea:
                            fileSyncResult.Add(HandleRootFolderBasedSync(siteConfigData.WorkareaPath, remoteSiteConfigData.WorkareaPath, syncParams, folderToSync, dependencyLinks));
                            break;

                        case FolderToSync.SitePrivateAssets:
                            fileSyncResult.Add(HandleRootFolderBasedSync(siteConfigData.PrivateAssetsPath, remoteSiteConfigData.PrivateAssetsPath, syncParams, folderToSync, dependencyLinks));
                            break;

                        case FolderToSync.AssetLibrary:
                            fileSyncResult.Add(HandleRootFolderBasedSync(siteConfigData.AssetLibraryPath, remoteSiteConfigData.AssetLibraryPath, syncParams, folderToSync, dependencyLinks));
                            break;

                        case FolderToSync.Custom:
                            fileSyncResult.AddRange(HandleCustomFolderSync(siteConfigData, remoteSiteConfigData, syncParams, folderToSync, dependencyLinks));
                            break;
                    }
                }
            }
            catch (Exception ex)
            {
                // Logs the exception with every input for diagnosis. The bare throw then rethrows
                // it with its original stack trace.
                ConsoleWriter.WriteLine(ex, siteConfigData, remoteSiteConfigData, syncParams, folderToSync, dependencyLinks);
                throw;
            }

            return fileSyncResult;
        }

        /// <summary>
        /// Handle the root folder based sync
        /// </summary>
        /// <param name="localPath">Local path</param>
        /// <param name="remotePath">Remote path</param>
        /// <param name="syncParams">Sync parameters</param>
        /// <param name="folderToSync">Folder to sync</param>
        /// <param name="dependencyLinks">List of dependency links, can be null</param>
        /// <returns>File sync result</returns>
        private static FileSyncResult HandleRootFolderBasedSync(string localPath, string remotePath, ISyncProfileActions syncParams, FolderToSync folderToSync, List<ContentDependencyLink> dependencyLinks = null)
        {
            try
            {
                {
                    // Full-root sync is used when there are no links, and always for AssetLibrary,
                    // even if links exist. Otherwise the root may be narrowed to the folder the
                    // links share.
                    return (dependencyLinks == null || dependencyLinks.Count == 0) || folderToSync == FolderToSync.AssetLibrary
                        ? SyncDirectories(localPath, remotePath, syncParams, folderToSync)
                        : OptimizeFolderSyncForDependencies(localPath, remotePath, syncParams, folderToSync, dependencyLinks);
                }
            }
            catch (Exception ex)
            {
                // On failure, Errored is logged here and Ended is then logged by the finally
                // block, so a failed run records both. A successful run records only Ended here;
                // Started is logged inside SyncDirectories.
                SyncCommLogger.LogFolderSyncStatus(
                    syncParams,
                    folderToSync,
                    FileSyncStatus.Errored,
                    ex.Message,
                    Path.GetFileName(localPath));
                throw;
            }
            finally
            {
                // The folder name logged is the root's, even when the sync ran on a narrowed
                // subfolder.
                SyncCommLogger.LogFolderSyncStatus(
                    syncParams,
                    folderToSync,
                    FileSyncStatus.Ended,
                    string.Empty,
                    Path.GetFileName(localPath));
            }
        }

        /// <summary>
        /// Optimize the folder sync for dependencies
        /// </summary>
        /// <param name="localPath">Local path</param>
        /// <param name="remotePath">Remote path</param>
        /// <param name="syncParams">Sync parameters</param>
        /// <param name="folderToSync">Folder to sync</param>
        /// <param name="dependencyLinks">Dependency links</param>
        /// <returns>File sync result</returns>
        private static FileSyncResult OptimizeFolderSyncForDependencies(string localPath, string remotePath, ISyncProfileActions syncParams, FolderToSync folderToSync, List<ContentDependencyLink> dependencyLinks)
        {
            // Returns the result of syncing either the narrowed folder pair or, if narrowing isn't
            // possible, the full root pair.
            List<string> flattenedFullFolderNames;
            List<List<string>> folderParts;
            {
                DebugWriter.WriteLine("contentdp", $"Entered for localPath={localPath}, remotePath={remotePath}, dependencyLinks.Count={dependencyLinks.Count}");

                string localRootFolderName = Path.GetFileName(localPath).ToLower();
                string remoteRootFolderName = Path.GetFileName(remotePath).ToLower();
                if (string.IsNullOrEmpty(localRootFolderName) && localPath.EndsWith(@"\"))
                {
                    localRootFolderName = Path.GetFileName(Path.GetDirectoryName(localPath)).ToLower();
                }

                if (string.IsNullOrEmpty(remoteRootFolderName) && remotePath.EndsWith(@"\"))
                {
                    remoteRootFolderName = Path.GetFileName(Path.GetDirectoryName(remotePath)).ToLower();
                }

                // Duplicate folder names are collapsed first, and the null that GetFullFolderName
                // may return is dropped.
                flattenedFullFolderNames = dependencyLinks.Select(p => p.GetFullFolderName()).Distinct().ToList();
                flattenedFullFolderNames.RemoveAll(folder => folder == null);
                folderParts = new List<List<string>>();

                for (int i = 0; i < flattenedFullFolderNames.Count; i++)
                {
                    // Folder names use '/' separators. Empty segments are dropped and the rest are
                    // lowercased, so "/Site/Images/Banners/" becomes ["site","images","banners"].
                    string[] splitFolderParts = flattenedFullFolderNames[i].Split('/');

                    var fldP = splitFolderParts.Where(p => !string.IsNullOrEmpty(p)).Select(p => p.ToLower()).ToList();

                    // Removes every segment equal to a root folder name, in any position. Which
                    // root names are removed depends on direction: both for BothDirections, only
                    // the remote root for SourceToDestination, only the local root for
                    // DestinationToSource.
                    switch (syncParams.SyncDirection)
                    {
                        case SyncDirection.BothDirections:
                            fldP =
                                fldP.Where(p => string.Compare(p, localRootFolderName, ignoreCase: true) != 0)
                                    .ToList()
                                    .Where(p => string.Compare(p, remoteRootFolderName, ignoreCase: true) != 0)
                                    .ToList();
                            break;

                        case SyncDirection.SourceToDestination:
                            fldP =
                                fldP.Where(p => string.Compare(p, remoteRootFolderName, ignoreCase: true) != 0)
                                    .ToList();
                            break;

                        case SyncDirection.DestinationToSource:
                            fldP =
                                fldP.Where(p => string.Compare(p, localRootFolderName, ignoreCase: true) != 0)
                                    .ToList();
                            break;
                    }

                    folderParts.Add(fldP);
                }

                // Sorting shortest first lets the shortest list set the upper bound on how long
                // the shared prefix can be.
                folderParts = folderParts.OrderBy(p => p.Count).ToList();
            }

            DebugWriter.WriteLine("contentdp", $"Ordered {folderParts.Count} folder parts by length asc.");

            // Maps a segment position to the segment that every list holds there. Because each
            // list is scanned from position 0 and the scan stops at the first mismatch, only a
            // prefix starting at 0 is recorded. Example: [images,banners], [images,logos],
            // [images,banners,home] record only {0: images}, because "banners" is at position 1 in
            // just two of the three lists.
            var partIndexes = new Dictionary<int, List<string>>();
            for (int i = 0; i < folderParts.Count; i++)
            {
                for (int j = 0; j < folderParts[i].Count; j++)
                {
                    int partIndex = j;
                    string part = folderParts[i][j];
                    DebugWriter.WriteLine("contentdp", $"Analyzing part={part} @ index={partIndex}");

                    // A list too short to reach this position counts as not sharing. A list
                    // emptied by the root-name filter therefore stops all matching, and the prefix
                    // stays empty.
                    int fullCountWithPart = folderParts.Where(p => p.Count > partIndex && p[partIndex] == part).Count();
                    if (fullCountWithPart != folderParts.Count)
                    {
                        break;
                    }
                    else
                    {
                        if (partIndexes.ContainsKey(partIndex))
                        {
                            // A later list reaching an already recorded position carries on if its
                            // segment matches the recorded one; otherwise it stops.
                            if (partIndexes[partIndex].Contains(part))
                                continue;
                            else
                                break;
                        }
                        else
                        {
                            partIndexes.Add(partIndex, new List<string>() { part });
                            DebugWriter.WriteLine("contentdp", $"part={part} @ index={partIndex} is shared.");
                        }
                    }
                }
            }

            {
                var topMostFolderParts = new StringBuilder();

                // Joins the shared segments in position order, each with a leading backslash. The
                // example above gives "\images".
                var indexList = partIndexes.OrderBy(p => p.Key).Select(p => p.Key).ToList();
                for (int i = 0; i < indexList.Count; i++)
                {
                    if ((partIndexes[indexList[i]] != null) && partIndexes[indexList[i]].Any())
                    {
                        topMostFolderParts.Append(@"\" + partIndexes[indexList[i]][0]);
                    }
                }

                string topMostFolder = topMostFolderParts.ToString();
                DebugWriter.WriteLine("contentdp", $"topMostFolder={topMostFolder}");

                // Joining the root and a prefix that starts with "\" can give "\\". Collapsing
                // that keeps a leading UNC "\\".
                string optimizedLocalPath = FilePathAdjuster.CollapseSeparators(localPath + topMostFolder);
                string optimizedRemotePath = FilePathAdjuster.CollapseSeparators(remotePath + topMostFolder);
                DebugWriter.WriteLine("contentdp", $"optimizedLocalPath={optimizedLocalPath}, optimizedRemotePath={optimizedRemotePath}");

                // Each check may cut one trailing segment or more off both paths together until
                // the folder exists. DestinationToSource checks only the remote side and
                // SourceToDestination only the local side. BothDirections checks local first, then
                // remote.
                if (syncParams.SyncDirection == SyncDirection.DestinationToSource)
                {
                    HandleRemoteFolderExistenceCheck(syncParams, ref optimizedLocalPath, ref optimizedRemotePath);
                }
                else if (syncParams.SyncDirection == SyncDirection.SourceToDestination)
                {
                    HandleLocalFolderExistenceCheck(ref optimizedLocalPath, ref optimizedRemotePath);
                }
                else if (syncParams.SyncDirection == SyncDirection.BothDirections)
                {
                    HandleLocalFolderExistenceCheck(ref optimizedLocalPath, ref optimizedRemotePath);
                    HandleRemoteFolderExistenceCheck(syncParams, ref optimizedLocalPath, ref optimizedRemotePath);
                }

                // The narrowed remote path is queried again here, because the walk-up may have
                // stopped at a folder that is still missing remotely.
                var response = CheckRemoteFolderExistence(optimizedRemotePath, syncParams);
                // Falls back to the full roots if either path is empty, either folder is missing,
                // or walking up left a path no longer than its root. For example, an empty
                // topMostFolder gives a path of the same length as the root and takes this branch.
                if (string.IsNullOrEmpty(optimizedLocalPath) || string.IsNullOrEmpty(optimizedRemotePath) ||
                    (!Directory.Exists(optimizedLocalPath) || !FolderExistsRemotely(response)) ||
                          optimizedLocalPath.Length <= localPath.Length || optimizedRemotePath.Length <= remotePath.Length)
                {
                    // The message shows "NULL" for a null path and nothing otherwise; it doesn't
                    // print the path values.
                    DebugWriter.WriteLine(
                        "contentdp",
                        $"Custom file sync not possible. Starting regular file sync. [optimizedLocalPath={(optimizedLocalPath == null ? "NULL" : string.Empty)}, optimizedRemotePath={(optimizedRemotePath == null ? "NULL" : string.Empty)}]");
                    // The fallback still passes the dependency links to the orchestrator.
                    return SyncDirectories(localPath, remotePath, syncParams, folderToSync, dependencyLinks: dependencyLinks);
                }

                DebugWriter.WriteLine(
                    "contentdp",
                    $"Going to successfully start custom file sync with optimizedLocalPath={optimizedLocalPath}, optimizedRemotePath={optimizedRemotePath}");

                // The orchestrator receives Custom for the narrowed folder. The original folder
                // type is passed as the parent, and SyncDirectories logs Started under it.
                return SyncDirectories(
                    optimizedLocalPath,
                    optimizedRemotePath,
                    syncParams,
                    FolderToSync.Custom,
                    folderToSync,
                    dependencyLinks: dependencyLinks);
            }
        }

        /// <summary>
        /// While the local folder is missing, removes one trailing segment from both paths and
        /// recurses. This keeps the two paths at the same depth. It returns at once if either path
        /// is empty, leaving both unchanged.
        /// </summary>
        private static void HandleLocalFolderExistenceCheck(ref string optimizedLocalPath, ref string optimizedRemotePath)
        {
            if (string.IsNullOrEmpty(optimizedLocalPath) || string.IsNullOrEmpty(optimizedRemotePath))
            {
                return;
            }

            if (!Directory.Exists(optimizedLocalPath))
            {
                SetToParentFolder(ref optimizedLocalPath, ref optimizedRemotePath);

                if (Directory.Exists(optimizedLocalPath))
                {
                    DebugWriter.WriteLine("contentdp", $"optimizedLocalPath={optimizedLocalPath} exists locally, returning..");
                }
                else
                {
                    DebugWriter.WriteLine("contentdp", $"optimizedLocalPath={optimizedLocalPath} does NOT exist locally.");
                    HandleLocalFolderExistenceCheck(ref optimizedLocalPath, ref optimizedRemotePath);
                }
            }
        }

        private static void SetToParentFolder(ref string optimizedLocalPath, ref string optimizedRemotePath)
        {
            // A single trailing backslash is removed first. Otherwise GetFileName would return an
            // empty string and nothing would be cut.
            if (optimizedLocalPath.EndsWith("\\"))
            {
                optimizedLocalPath = optimizedLocalPath.Substring(0, optimizedLocalPath.Length - 1);
            }

            if (optimizedRemotePath.EndsWith("\\"))
            {
                optimizedRemotePath = optimizedRemotePath.Substring(0, optimizedRemotePath.Length - 1);
            }

            // Each path's own last segment is measured and cut separately, so local and remote
            // roots of different lengths are both handled. The result keeps a trailing backslash,
            // which the next call strips first.
            string toBeRemoved = Path.GetFileName(optimizedLocalPath);
            // Only the last segment is cut from the end of the path.
            // Example: "C:\a\x\a" becomes "C:\a\x\".
            optimizedLocalPath = FilePathAdjuster.CollapseSeparators(optimizedLocalPath.Substring(0, optimizedLocalPath.Length - toBeRemoved.Length));
            toBeRemoved = Path.GetFileName(optimizedRemotePath);
            optimizedRemotePath = FilePathAdjuster.CollapseSeparators(optimizedRemotePath.Substring(0, optimizedRemotePath.Length - toBeRemoved.Length));

            DebugWriter.WriteLine("contentdp", $"optimizedLocalPath={optimizedLocalPath}, optimizedRemotePath={optimizedRemotePath}");
        }

        private static bool FolderExistsRemotely(CheckFolderExistenceResponse response)
        {
            // A missing response or an unset FolderExistsRemotely is treated as the folder not
            // existing.
            return response == null ? false : response.FolderExistsRemotely ?? false;
        }

        /// <summary>
        /// Each call costs at least one remote query and checks at most two levels of the remote
        /// path. If the parent is also missing remotely, the further walk-up follows local
        /// existence only. The remote side is then settled by the final check in
        /// OptimizeFolderSyncForDependencies.
        /// </summary>
        private static void HandleRemoteFolderExistenceCheck(
            ISyncProfileActions syncParams,
            ref string optimizedLocalPath,
            ref string optimizedRemotePath)
        {
            if (string.IsNullOrEmpty(optimizedLocalPath) || string.IsNullOrEmpty(optimizedRemotePath))
            {
                return;
            }

            var response = CheckRemoteFolderExistence(optimizedRemotePath, syncParams);

            if (!FolderExistsRemotely(response))
            {
                SetToParentFolder(ref optimizedLocalPath, ref optimizedRemotePath);

                response = CheckRemoteFolderExistence(optimizedRemotePath, syncParams);

                if (!FolderExistsRemotely(response))
                {
                    DebugWriter.WriteLine("contentdp", $"optimizedRemotePath={optimizedRemotePath} does NOT exist remotely.");
                    HandleLocalFolderExistenceCheck(ref optimizedLocalPath, ref optimizedRemotePath);
                }
                else
                {
                    DebugWriter.WriteLine("contentdp", $"optimizedRemotePath={optimizedRemotePath} exists remotely, returning..");
                }
            }
        }

        /// <summary>
        /// The service address comes from the profile's RemoteUrl. A local-server address calls
        /// SiteCommunicationService in-process without opening a channel.
        /// </summary>
        private static CheckFolderExistenceResponse CheckRemoteFolderExistence(string optimizedRemotePath, ISyncProfile syncParams)
        {
            Communication.SiteCommunicationServiceReference.ISiteCommunicationChannel channel = null;
            CheckFolderExistenceResponse response = null;

            string remoteAddress = ServerUrlParser.GetSiteCommServiceUrl(syncParams.RemoteUrl);
            if (EnvironmentHelper.IsLocalServerCall(remoteAddress))
            {
                response = new SiteCommunicationService().CheckFolderExistence(optimizedRemotePath);
            }
            else
            {
                var channelManager = new ChannelManager<Communication.SiteCommunicationServiceReference.ISiteCommunicationChannel>();
                try
                {
                    // Opens a non-streamed channel for this single call and counts it as a remote
                    // call.
                    channel = channelManager.GetNonStreamedChannel(remoteAddress);
                    JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                    response = channel.CheckFolderExistence(optimizedRemotePath);
                }
                finally
                {
                    // The channel manager is closed even when the call throws. The exception still
                    // passes to the caller.
                    channelManager.Close();
                }
            }

            return response;
        }

        /// <summary>
        /// Handle custom folder sync
        /// </summary>
        /// <param name="siteConfigData">Source site config data</param>
        /// <param name="remoteSiteConfigData">Remote site config data</param>
        /// <param name="syncParams">Sync parameters</param>
        /// <param name="folderToSync">Folder to sync</param>
        /// <param name="dependencyLinks">Dependency links</param>
        /// <returns>List of file sync results</returns>
        private static List<FileSyncResult> HandleCustomFolderSync(SiteConfigurationData siteConfigData, SiteConfigurationData remoteSiteConfigData, ISyncProfileActions syncParams, FolderToSync folderToSync, List<ContentDependencyLink> dependencyLinks = null)
        {
            // Returns an empty list, without syncing or logging, when there are no links. Unlike
            // root-based sync, no Ended status is logged here.
            var result = new List<FileSyncResult>();

            if (dependencyLinks == null || dependencyLinks.Count == 0)
            {
                return result;
            }

            {
                // Links without a FolderName are skipped. Each distinct name becomes one sync
                // under SitePath.
                var customFolderNames = dependencyLinks.Where(p => p.FolderName != null).Select(p => p.FolderName).Distinct().ToList();
                List<ContentDependencyLink> filteredDependencyLinks;

                for (int i = 0; i < customFolderNames.Count; i++)
                {
                    // Each folder's sync receives only its own links. Links named "a", "b", "a"
                    // give two syncs: "<SitePath>\a" with two links and "<SitePath>\b" with one.
                    filteredDependencyLinks = dependencyLinks.Where(p => p.FolderName == customFolderNames[i]).ToList();
                    result.Add(SyncDirectories(siteConfigData.SitePath + @"\" + customFolderNames[i], remoteSiteConfigData.SitePath + @"\" + customFolderNames[i], syncParams, folderToSync, dependencyLinks: filteredDependencyLinks));
                }
            }

            return result;
        }

        /// <summary>
        /// Logs Started under the parent folder type when one is given, otherwise under
        /// folderToSync. Then it runs a new orchestrator on the pair. On failure it increments the
        /// exception counter and rethrows.
        /// </summary>
        public static FileSyncResult SyncDirectories(string localFilePath, string remoteFilePath, ISyncProfileActions syncParams, FolderToSync folderToSync, FolderToSync? parentFolderToSync = null, List<ContentDependencyLink> dependencyLinks = null)
        {
            DebugWriter.WriteLine($"Entered.");

            SyncCommLogger.LogFolderSyncStatus(
                syncParams,
                parentFolderToSync == null ? folderToSync : (FolderToSync)parentFolderToSync,
                FileSyncStatus.Started,
                string.Empty,
                Path.GetFileName(localFilePath));

            {
                try
                {
                    // A missing local folder is created, so the orchestrator always gets an
                    // existing source directory, even an empty one.
                    if (!Directory.Exists(localFilePath))
                    {
                        Directory.CreateDirectory(localFilePath);
                    }

                    BaseEkFileSyncOrchestrator syncOrchestrator = FileSyncOrchestrationManager.CreateOrchestrator();
                    string sourcePath = localFilePath.TrimEnd('\\');
                    return syncOrchestrator.Synchronize(
                        sourcePath,
                        remoteFilePath.TrimEnd('\\'),
                        syncParams,
                        folderToSync,
                        dependencyLinks);
                }
                catch
                {
                    JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
                    throw;
                }
            }
        }
    }
}
