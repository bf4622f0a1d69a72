/*
 * Runs file synchronization between a local and a remote folder while keeping only one run at a
 * time for each pair of folder paths and server names. It also builds the include and exclude
 * lists of the sync profile's scope filter before a derived class does the transfer. Synchronize
 * registers an identifier in ServiceSyncStatus under a static lock, polls once a second while
 * another run holds it, calls InternalSynchronize, and unregisters in a finally. The configuration
 * helpers change profileActions.ScopeFilter in place, and each of its three lists is guarded by
 * its own lock object. The content-dependency helpers turn dependency links into included folders,
 * then exclude every subfolder found under the root folders that is not included.
 */
using Jallavik.Cms;
using Jallavik.Cms.Contracts;
using Jallavik.FileSync.Common;
using SyncDirection = Jallavik.FileSync.Common.SyncDirection;
using Jallavik.FileSync.Framework;
using Jallavik.Sync.Entities;
using Jallavik.Sync.SyncServices;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace Jallavik.Sync.Communication
{
    using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
    using Microsoft.Practices.Unity;
    
    public abstract class BaseEkFileSyncOrchestrator
    {
        /// <summary>
        /// Comma-separated file patterns that ConfigureParamsForWorkAreaSync splits and appends to
        /// FileNameExcludes.
        /// </summary>
        public const string _workareaFileSyncDefaultExcludes = "*.tellara,*.svn,*.tekt,*._svn";
        /// <summary>
        /// Comma-separated folder names that ConfigureParamsForWorkAreaSync splits and appends to
        /// SubdirectoryExcludes.
        /// </summary>
        public const string _workareaDirectorySyncDefaultExcludes = "ewebeditpro,help,explorer,ewebdiff,documents,foundation,resources,sync,obj";

        /// <summary>
        /// Static, so every orchestrator instance writes the repeated "waiting" message from
        /// Synchronize's polling loop through this one writer.
        /// </summary>
        protected static NonVerboseWriter _fileSyncWaitLogWriter = NonVerboseWriter.GetNewInstance(5);
        /// <summary>
        /// Static, so the check and registration in Synchronize are serialized across all instances
        /// and derived types in the process, not per object.
        /// </summary>
        protected static Object _synchronizeSyncLock = new object();
        protected static Object _persistentFileHashStorageSaveSyncLock = new object();

        protected ISyncProfileActions _syncProfileActions;

        /// <summary>
        /// Does the real transfer. Synchronize calls it only after registering the identifier for
        /// these folders and servers, and unregisters that identifier after it returns or throws.
        /// </summary>
        protected abstract FileSyncResult InternalSynchronize(string localFolderPath, string remoteFolderPath,
           ISyncProfileActions profileActions, FolderToSync folderToSync, List<ContentDependencyLink> dependencyLinks);


        /// <summary>
        /// Synchronizes the specified folders
        /// </summary>
        /// <param name="localFolderPath">Local (i.e., sending server) folder</param>
        /// <param name="remoteFolderPath">Remote (i.e., receiving server) folder</param>
        /// <param name="profileActions">Sync Profile to use for source and destination servers</param>
        /// <returns>FileSyncResult object containing the result of the synchronization</returns>
        public FileSyncResult Synchronize(string localFolderPath, string remoteFolderPath, 
            ISyncProfileActions profileActions, FolderToSync folderToSync, List<ContentDependencyLink> dependencyLinks = null)
        {
            // Replaced by the result of InternalSynchronize, or returned as a default result on
            // the skip path.
            var fileSyncResult = new FileSyncResult();

            // Leaves only by the break after a successful registration or by the return on the
            // skip path. Otherwise it polls until the other run unregisters.
            while (true)
            {
                // _synchronizeSyncLock is held only for the check and the registration, so the
                // wait below does not block callers for other folders, and two callers cannot
                // both pass the check before either registers.
                lock (_synchronizeSyncLock)
                {
                    // The identifier is made of four values: both folder paths and both server
                    // names. The same folders between other servers do not block this call.
                    if (!ServiceSyncStatus.PresentInCurrentlyRunningFileSyncIdentifiers(localFolderPath, remoteFolderPath,
                        profileActions.SourceServerName, profileActions.RemoteServerName))
                    {
                        ServiceSyncStatus.AddToCurrentlyRunningFileSyncIdentifiers(localFolderPath, remoteFolderPath, 
                            profileActions.SourceServerName, profileActions.RemoteServerName);
                        break;
                    }

                    // If configured, the call returns a default FileSyncResult without running the
                    // sync, instead of waiting for the run in progress.
                    if (CommonConfig.SkipFileSyncIfSameFoldersAreCurrentlyBeingSynced())
                    {
                        DebugWriter.WriteLine("filesync", "Skipping file sync as the same set of folders are currently being synced.", 1);
                        fileSyncResult = new FileSyncResult();
                        return fileSyncResult;
                    }

                    // Logged once on each pass of the polling loop, while the lock is still held.
                    _fileSyncWaitLogWriter.WriteLine("filesync", "Waiting for another file sync on the same folders to get over.", 2);
                }

                // The sleep is outside the lock, so the running sync's finally can take the lock
                // and unregister. Sleeping inside the lock would stop that removal and the loop
                // would never end.
                System.Threading.Thread.Sleep(1000);
            }
            // The finally always removes the identifier registered above, even when
            // InternalSynchronize throws. Without that removal, later calls for the same
            // folders would wait forever or always skip.
            try
            {
                fileSyncResult = InternalSynchronize(localFolderPath, remoteFolderPath, profileActions, folderToSync, dependencyLinks);
            }
            finally
            {
                lock (_synchronizeSyncLock)
                {
                    ServiceSyncStatus.RemoveFromCurrentlyRunningFileSyncIdentifiers(localFolderPath, remoteFolderPath, 
                        profileActions.SourceServerName, profileActions.RemoteServerName);
                }
            }
            return fileSyncResult;
        }

        /// <summary>
        /// Returns null when neither change-detection option is enabled. The file-inclusion filter
        /// is used only when the profile has no FileNameIncludes. If includes exist, the code falls
        /// through to the folder-exclusion check.
        /// </summary>
        protected static DetectChangesHelper.ChangeResponse GetChangeDetectionResponse(string localFolderPath, string remoteFolderPath,
                    ISyncProfileActions profileActions)
        {
            DetectChangesHelper.ChangeResponse response = null;
            if (CommonConfig.EnableFileSyncFilterByFileInclusionChangeDetection())
            {
                // A null or empty include list selects the inclusion-based detection. A non-empty
                // list skips it, even when the option is on.
                if (profileActions.ScopeFilter.FileNameIncludes == null || profileActions.ScopeFilter.FileNameIncludes.Count == 0)
                {
                    // The status is saved before detection runs, so it shows which filtering step
                    // is in progress.
                    SyncStatusInfoList.SaveSyncInformation(profileActions, 
                        SyncStatusCode.File_Perform_Filtering_By_FileInclusion, profileActions.RequestState.StatusInfo);
                    response = FileSyncChangeDetectionHelper.DetectFileChangesAndApplySyncFilter(localFolderPath, remoteFolderPath, profileActions,
                        FileSyncChangeDetectionHelper.FilterOptions.FileInclusionFilter);
                    return response;
                }
            }
            // Runs only if the inclusion branch did not return, so at most one detection call is
            // made.
            if (CommonConfig.EnableFileSyncFilterByFolderExclusionChangeDetection())
            {
                SyncStatusInfoList.SaveSyncInformation(profileActions, 
                            SyncStatusCode.File_Perform_Filtering_By_ExcludeFolders, profileActions.RequestState.StatusInfo);
                response = FileSyncChangeDetectionHelper.DetectFileChangesAndApplySyncFilter(localFolderPath, remoteFolderPath, profileActions,
                        FileSyncChangeDetectionHelper.FilterOptions.FolderExclusionFilter);
            }

            // Still null if the folder-exclusion option is off and the inclusion branch was not
            // taken.
            return response;
        }

        /// <summary>
        /// ConfigureParams runs first because it creates the ScopeFilter and the
        /// SubdirectoryExcludes list, which the Templates and WorkArea steps then append to. Other
        /// folder types get only the general settings.
        /// </summary>
        protected void ConfigureSyncParameters(ISyncProfileActions profileActions, FolderToSync folderToSync)
        {
            ConfigureParams(profileActions, folderToSync);
            if (folderToSync == FolderToSync.Templates)
            {
                ConfigureParamsForTemplatesSync(profileActions);
            }
            else if (folderToSync == FolderToSync.WorkArea)
            {
                ConfigureParamsForWorkAreaSync(profileActions);
            }
        }

        /// <summary>
        /// Reads ScopeFilter and all three lists without null checks, so they must already exist.
        /// "thumbs.db" is added on every call, so repeated calls leave duplicates. The null and
        /// empty entries are removed afterwards.
        /// </summary>
        protected static void RemoveInvalidScopeFilterValues(ISyncProfileActions profileActions)
        {
            lock (profileActions.ScopeFilter.FileNameExcludesSyncLock)
            {
                profileActions.ScopeFilter.FileNameExcludes.Add("thumbs.db");
                profileActions.ScopeFilter.FileNameExcludes.RemoveAll(s => String.IsNullOrEmpty(s));
            }
            lock (profileActions.ScopeFilter.SubdirectoryExcludesSyncLock)
            {
                profileActions.ScopeFilter.SubdirectoryExcludes.RemoveAll(s => String.IsNullOrEmpty(s));
            }
            lock (profileActions.ScopeFilter.FileNameIncludesSyncLock)
            {
                profileActions.ScopeFilter.FileNameIncludes.RemoveAll(s => String.IsNullOrEmpty(s));
            }
        }

        /// <summary>
        /// A null folderToSync gives null. Folder types with no case here, such as Templates, give
        /// an empty list. Callers treat both results as "no roots".
        /// </summary>
        protected List<FileSyncOrchestratorRootFolder> GetRootFolderNames(FolderToSync? folderToSync, ISyncProfile profileActions)
        {
            if (folderToSync == null) { return null; }

            var rootFolderNames = new List<FileSyncOrchestratorRootFolder>();
            // Read only in the AssetLibrary case, where the profile's real direction is first
            // copied into it.
            var syncDirection = SyncDirection.Outbound;
            switch (folderToSync)
            {
                case FolderToSync.Assets:
                    GenerateRootFolderNames(profileActions, profileActions.AssetsPath, profileActions.RemoteAssetsPath, rootFolderNames);
                    break;
                case FolderToSync.PrivateAssets:
                    GenerateRootFolderNames(profileActions, profileActions.PrivateAssetsPath, profileActions.RemotePrivateAssetsPath, rootFolderNames);
                    break;
                case FolderToSync.UploadedFiles:
                    GenerateRootFolderNames(profileActions, profileActions.UploadedFilesPath, profileActions.RemoteUploadedFilesPath, rootFolderNames);
                    break;
                case FolderToSync.UploadedImages:
                    GenerateRootFolderNames(profileActions, profileActions.UploadedImagesPath, profileActions.RemoteUploadedImagesPath, rootFolderNames);
                    break;
                case FolderToSync.WorkArea:
                    GenerateRootFolderNames(profileActions, profileActions.WorkareaPath, profileActions.RemoteWorkareaPath, rootFolderNames);
                    break;
                case FolderToSync.AssetLibrary:
                    // The asset library always uses both local and remote roots, whatever the
                    // configured direction. The direction is forced to Bidirectional just for this
                    // call.
                    syncDirection = profileActions.SyncDirection;
                    try
                    {
                        profileActions.SyncDirection = SyncDirection.Bidirectional;
                        GenerateRootFolderNames(profileActions, profileActions.AssetLibraryPath, profileActions.RemoteAssetLibraryPath, rootFolderNames);
                    }
                    finally
                    {
                        // The finally puts the profile's direction back even if
                        // GenerateRootFolderNames throws. Otherwise the forced Bidirectional value
                        // would stay on the profile.
                        profileActions.SyncDirection = syncDirection;
                    }
                    break;
            }
            return rootFolderNames;
        }

        /// <summary>
        /// Appends to the caller's list and does not clear it. Paths are lowercased, so later
        /// Contains and Distinct checks compare the same case. For example, Bidirectional with
        /// "C:\Site\Assets" and "D:\R\Assets" adds "c:\site\assets" as local and "d:\r\assets" as
        /// remote. A direction with no case here adds nothing.
        /// </summary>
        protected void GenerateRootFolderNames(ISyncProfile profileActions, string localPath, string remotePath, List<FileSyncOrchestratorRootFolder> rootFolderNames)
        {
            switch (profileActions.SyncDirection)
            {
                case SyncDirection.Bidirectional:
                    rootFolderNames.Add(new FileSyncOrchestratorRootFolder { Path = localPath.ToLower(), IsRemote = false });
                    rootFolderNames.Add(new FileSyncOrchestratorRootFolder { Path = remotePath.ToLower(), IsRemote = true });
                    break;
                case SyncDirection.PullOnly:
                    rootFolderNames.Add(new FileSyncOrchestratorRootFolder { Path = remotePath.ToLower(), IsRemote = true });
                    break;
                case SyncDirection.Outbound:
                    rootFolderNames.Add(new FileSyncOrchestratorRootFolder { Path = localPath.ToLower(), IsRemote = false });
                    break;
            }
        }
        
        /// <summary>
        /// Forms every pairing of a relative folder with a root folder. For example,
        /// ["images\logos"] with roots ["c:\site\assets", "d:\r\assets"] gives
        /// "c:\site\assets\images\logos" and "d:\r\assets\images\logos", each passed through
        /// CollapseSeparators. The original relative entries are not in the result.
        /// </summary>
        protected List<string> GetCompleteIncludedFolderPaths(List<string> includedFolders, List<string> uniqueRootFolderPaths)
        {
            var newIncludedFolders = new List<string>();
            for (int i = 0; i < includedFolders.Count; i++)
            {
                for (int j = 0; j < uniqueRootFolderPaths.Count; j++)
                {
                    // The "\\" joins root and relative folder. CollapseSeparators then handles any
                    // separator that the root or the relative part already brings.
                    string newIncludedFolder = FilePathAdjuster.CollapseSeparators((uniqueRootFolderPaths[j] + "\\" + includedFolders[i]).ToLower());
                    // Skips repeats in the output and any joined path already present, as given,
                    // in the input list.
                    if (!newIncludedFolders.Contains(newIncludedFolder) && !includedFolders.Contains(newIncludedFolder))
                    {
                        newIncludedFolders.Add(newIncludedFolder);
                    }
                }
            }
            return newIncludedFolders;
        }
        
        /// <summary>
        /// Builds one debug message. The header line comes first, then a section for each non-null,
        /// non-empty list. For example, FileNameExcludes ["*.tmp","thumbs.db"] gives ",
        /// FileNameExcludes=(*.tmp, thumbs.db)" plus CRLF. The lists are read without taking their
        /// locks.
        /// </summary>
        protected void LogSyncScopeFilter(EkFileSyncScopeFilter filter, string localFolderPath, string remoteFolderPath, 
                    FolderToSync folderToSync, string sourceServer, string receivingServer)
        {
            if (filter == null)
            {
                return;
            }

            var builder = new StringBuilder();
            builder.Append(String.Format("SourceServer='{0}', ReceivingServer='{1}', LocalFilePath='{2}', RemoteFilePath='{3}', FolderToSync='{4}'\r\n", sourceServer, receivingServer, localFolderPath, remoteFolderPath, folderToSync));

            if (filter.FileNameExcludes != null && filter.FileNameExcludes.Count > 0)
            {
                builder.Append(", FileNameExcludes=(");
                for (int i = 0; i < filter.FileNameExcludes.Count; i++)
                {
                    // The first item has no leading separator, so items come out comma-separated
                    // with no trailing comma.
                    if (i == 0)
                    {
                        builder.Append(filter.FileNameExcludes[i]);
                    }
                    else
                    {
                        builder.Append(", " + filter.FileNameExcludes[i]);
                    }
                }
                builder.Append(")\r\n");
            }

            if (filter.SubdirectoryExcludes != null && filter.SubdirectoryExcludes.Count > 0)
            {
                builder.Append(", SubdirectoryExcludes=(");
                for (int i = 0; i < filter.SubdirectoryExcludes.Count; i++)
                {
                    if (i == 0)
                    {
                        builder.Append(filter.SubdirectoryExcludes[i]);
                    }
                    else
                    {
                        builder.Append(", " + filter.SubdirectoryExcludes[i]);
                    }
                }
                builder.Append(")\r\n");
            }

            if (filter.FileNameIncludes != null && filter.FileNameIncludes.Count > 0)
            {
                builder.Append(", FileNameIncludes=(");
                for (int i = 0; i < filter.FileNameIncludes.Count; i++)
                {
                    if (i == 0)
                    {
                        builder.Append(filter.FileNameIncludes[i]);
                    }
                    else
                    {
                        builder.Append(", " + filter.FileNameIncludes[i]);
                    }
                }
                builder.Append(")\r\n");
            }

            DebugWriter.WriteLine("filesync", builder.ToString(), 1);
        }

        /// <summary>
        /// Empties each list under its own lock. A null filter, or a null list, is left as it is
        /// and not replaced with an empty one.
        /// </summary>
        protected void ClearAllFilters(EkFileSyncScopeFilter filter)
        {
            if (filter == null)
            {
                return;
            }

            lock (filter.FileNameExcludesSyncLock)
            {
                if (filter.FileNameExcludes != null && filter.FileNameExcludes.Count > 0)
                {
                    filter.FileNameExcludes.Clear();
                }
            }
            lock (filter.SubdirectoryExcludesSyncLock)
            {
                if (filter.SubdirectoryExcludes != null && filter.SubdirectoryExcludes.Count > 0)
                {
                    filter.SubdirectoryExcludes.Clear();
                }
            }
            lock (filter.FileNameIncludesSyncLock)
            {
                if (filter.FileNameIncludes != null && filter.FileNameIncludes.Count > 0)
                {
                    filter.FileNameIncludes.Clear();
                }
            }
        }

        /// <summary>
        /// Returns a new filter whose three lists are new List objects filled from the original.
        /// Later Add or Clear calls on the original's lists do not change this snapshot. A null
        /// original gives a filter with three empty lists rather than null.
        /// </summary>
        protected EkFileSyncScopeFilter StoreOriginalFilterValues(EkFileSyncScopeFilter original)
        {
            var savedValue = new EkFileSyncScopeFilter();
            lock (savedValue.FileNameExcludesSyncLock)
            {
                savedValue.FileNameExcludes = new List<string>();
            }
            lock (savedValue.FileNameIncludesSyncLock)
            {
                savedValue.FileNameIncludes = new List<string>();
            }
            lock (savedValue.SubdirectoryExcludesSyncLock)
            {
                savedValue.SubdirectoryExcludes = new List<string>();
            }

            if (original == null)
            {
                ClearAllFilters(savedValue);
                return savedValue;
            }

            ClearAllFilters(savedValue);

            // The original list is read under its own lock, and the snapshot's lock is nested
            // inside. No other code can hold the snapshot's lock yet, because the snapshot is
            // still local here.
            lock (original.FileNameExcludesSyncLock)
            {
                if (original.FileNameExcludes != null && original.FileNameExcludes.Count > 0)
                {
                    lock (savedValue.FileNameExcludesSyncLock)
                    {
                        savedValue.FileNameExcludes.AddRange(original.FileNameExcludes);
                    }
                }
            }
            lock (original.SubdirectoryExcludesSyncLock)
            {
                if (original.SubdirectoryExcludes != null && original.SubdirectoryExcludes.Count > 0)
                {
                    lock (savedValue.SubdirectoryExcludesSyncLock)
                    {
                        savedValue.SubdirectoryExcludes.AddRange(original.SubdirectoryExcludes);
                    }
                }
            }
            lock (original.FileNameIncludesSyncLock)
            {
                if (original.FileNameIncludes != null && original.FileNameIncludes.Count > 0)
                {
                    lock (savedValue.FileNameIncludesSyncLock)
                    {
                        savedValue.FileNameIncludes.AddRange(original.FileNameIncludes);
                    }
                }
            }

            return savedValue;
        }

        /// <summary>
        /// Copies the lists of the first argument into the second after clearing the second, then
        /// clears the first. Both end up as lists, so the first argument is left empty. A null
        /// second argument returns at once and leaves the first untouched. The first argument is
        /// dereferenced without a null check.
        /// </summary>
        protected void RestoreOriginalFilterValues(EkFileSyncScopeFilter fileSyncScopeFilter, EkFileSyncScopeFilter original)
        {
            if (original == null)
            {
                return;
            }

            // The target is cleared first, so after the copy it holds only the source values and
            // not a mix of old and new entries.
            ClearAllFilters(original);

            lock (fileSyncScopeFilter.FileNameExcludesSyncLock)
            {
                if (fileSyncScopeFilter.FileNameExcludes != null && fileSyncScopeFilter.FileNameExcludes.Count > 0)
                {
                    lock (original.FileNameExcludesSyncLock)
                    {
                        original.FileNameExcludes.AddRange(fileSyncScopeFilter.FileNameExcludes);
                    }
                }
            }
            lock (fileSyncScopeFilter.SubdirectoryExcludesSyncLock)
            {
                if (fileSyncScopeFilter.SubdirectoryExcludes != null && fileSyncScopeFilter.SubdirectoryExcludes.Count > 0)
                {
                    lock (original.SubdirectoryExcludesSyncLock)
                    {
                        original.SubdirectoryExcludes.AddRange(fileSyncScopeFilter.SubdirectoryExcludes);
                    }
                }
            }
            lock (fileSyncScopeFilter.FileNameIncludesSyncLock)
            {
                if (fileSyncScopeFilter.FileNameIncludes != null && fileSyncScopeFilter.FileNameIncludes.Count > 0)
                {
                    lock (original.FileNameIncludesSyncLock)
                    {
                        original.FileNameIncludes.AddRange(fileSyncScopeFilter.FileNameIncludes);
                    }
                }
            }
            // Runs after the copy, so the entries have already moved into the target before the
            // source is emptied.
            ClearAllFilters(fileSyncScopeFilter);
        }
        
        /// <summary>
        /// Asset-library variant: files are selected only by excluding folders. FileNameIncludes
        /// becomes just "*.*" and SubdirectoryExcludes is emptied. Each dependency file name, with
        /// its extension removed, is treated as a folder under the asset library roots. Every
        /// subfolder found under those roots that is not such a folder, or an ancestor of one, is
        /// then excluded.
        /// </summary>
        protected void ConfigureParamsForAssetLibraryContentDependencies(ISyncProfile profileActions, List<ContentDependencyLink> dependencyLinks, FolderToSync folderToSync)
        {
            if (folderToSync == FolderToSync.Templates) { return; }

            if (profileActions == null || dependencyLinks == null || dependencyLinks.Count == 0)
            {
                return;
            }
            DebugWriter.WriteLine("contentdp", "Entered", 1);
            DebugWriter.WriteLine("contentdp", String.Format("There are {0} dependency links.", dependencyLinks.Count), 1);

            if (profileActions.ScopeFilter == null)
            {
                profileActions.ScopeFilter = new EkFileSyncScopeFilter();
            }
            if (profileActions.ScopeFilter.FileNameIncludes == null)
            {
                profileActions.ScopeFilter.FileNameIncludes = new List<string>();
            }
           
            lock (profileActions.ScopeFilter.FileNameIncludesSyncLock)
            {
                // Clearing before adding "*.*" drops any file-specific includes, so every file in
                // a kept folder is synced.
                profileActions.ScopeFilter.FileNameIncludes.Clear();
                profileActions.ScopeFilter.FileNameIncludes.Add("*.*");
            }
            lock (profileActions.ScopeFilter.SubdirectoryExcludesSyncLock)
            {
                // Cleared so only the exclusions computed below apply. This line assumes
                // SubdirectoryExcludes is not null.
                profileActions.ScopeFilter.SubdirectoryExcludes.Clear();
            }

            // Leaves out names with a "thumb_" file name after a forward or back slash, compared
            // in lower case, and names that are empty. Each name is kept once.
            var fileNames = dependencyLinks.Where(p => p.GetFileName().ToLower().IndexOf("/thumb_") == -1 
                && p.GetFileName().ToLower().IndexOf("\\thumb_") == -1
                && !String.IsNullOrEmpty(p.GetFileName())).Select(p => p.GetFileName()).Distinct().ToList();

            var distinctFileNamesWithoutExtensions = new List<String>();
            for (int i = 0; i < fileNames.Count; i++)
            {
                if (!String.IsNullOrEmpty(fileNames[i]))
                {
                    if (String.IsNullOrEmpty(Path.GetExtension(fileNames[i])))
                    {
                        if (!distinctFileNamesWithoutExtensions.Contains(fileNames[i]))
                        {
                            distinctFileNamesWithoutExtensions.Add(fileNames[i]);
                        }
                    }
                    else
                    {
                        // The extension is removed with Replace, so every occurrence of that text
                        // goes, not only the trailing one. For example, "12/photo.jpg" becomes
                        // "12/photo".
                        var fileNameWithoutExtension = fileNames[i].Replace(Path.GetExtension(fileNames[i]), "");
                        if (!distinctFileNamesWithoutExtensions.Contains(fileNameWithoutExtension))
                        {
                            distinctFileNamesWithoutExtensions.Add(fileNameWithoutExtension);
                        }
                    }
                }
            }
            // Passing AssetLibrary makes GetRootFolderNames return both the local and the remote
            // asset library roots.
            var rootFolderNames = GetRootFolderNames(folderToSync, profileActions);

            // Without roots there are no subfolders to scan, so the include and exclude lists stay
            // as set above.
            if (rootFolderNames == null || rootFolderNames.Count == 0) { return; }

            var uniqueRootFolderPaths = rootFolderNames.Select(p => p.Path).Distinct().ToList();
            DebugWriter.WriteLine("contentdp", String.Format("{0} unique root folder paths from {1} root folders found.", uniqueRootFolderPaths.Count, rootFolderNames.Count), 1);

            var includedFolderNames = new StringBuilder();
            // Turns each relative name into a full lowercased path under every distinct root.
            var includedFolders = GetCompleteIncludedFolderPaths(distinctFileNamesWithoutExtensions, uniqueRootFolderPaths);
            DebugWriter.WriteLine("contentdp", String.Format("The included folders are: {0}", includedFolderNames), 1);

            var allSubFolders = new List<DirectoryInfo>();
            var consideredRootFolders = new List<String>();
            // Walks every root recursively once. Remote roots are listed through the site
            // communication service.
            GetAllSubFoldersForRootFolder(profileActions, allSubFolders, consideredRootFolders, rootFolderNames); 
            

            DebugWriter.WriteLine("contentdp", String.Format("Found {0} total sub folders with root folders.", allSubFolders.Count), 1);
            // Appends the exclusions to the list that was emptied above, so only this
            // computation's exclusions remain.
            PopulateExcludedSubFoldersInScopeFilter(profileActions, includedFolders, allSubFolders);
        }
        
        /// <summary>
        /// Builds includes and excludes from the dependency links for folders other than the asset
        /// library and templates. Each link adds its file name to FileNameIncludes and its folder
        /// to the included folders. Every subfolder under the scanned roots that is not an included
        /// folder, or an ancestor of one, is appended to SubdirectoryExcludes.
        /// </summary>
        protected void ConfigureParamsForContentDependencies(ISyncProfile profileActions, 
            List<ContentDependencyLink> dependencyLinks, FolderToSync folderToSync)
        {
            // The asset library is handled by the variant above, before the null checks here run.
            if (folderToSync == FolderToSync.AssetLibrary)
            {
                ConfigureParamsForAssetLibraryContentDependencies(profileActions, dependencyLinks, folderToSync);
                return;
            }
            if (folderToSync == FolderToSync.Templates) { return; }
            if (profileActions == null || dependencyLinks == null || dependencyLinks.Count == 0)
            {
                return;
            }

            DebugWriter.WriteLine("contentdp", "Entered", 1);
            DebugWriter.WriteLine("contentdp", String.Format("There are {0} dependency links.", dependencyLinks.Count), 1);

            if (profileActions.ScopeFilter == null)
            {
                profileActions.ScopeFilter = new EkFileSyncScopeFilter();
            }
            if (profileActions.ScopeFilter.FileNameIncludes == null)
            {
                profileActions.ScopeFilter.FileNameIncludes = new List<string>();
            }

            // These three lists are kept across all links. consideredRootFolders makes sure each
            // root is scanned only once in the whole loop.
            var masterIncludedFolders = new List<string>();
            var allSubFolders = new List<DirectoryInfo>();
            var consideredRootFolders = new List<String>();
            for (int i = 0; i < dependencyLinks.Count; i++)
            {
                var includedFolderNames = new List<string>();

                // Case-sensitive check done outside the lock, so the same name in different case
                // is added twice.
                if (profileActions.ScopeFilter.FileNameIncludes.Contains(dependencyLinks[i].GetFileName()) == false)
                {
                    lock (profileActions.ScopeFilter.FileNameIncludesSyncLock)
                    {
                        profileActions.ScopeFilter.FileNameIncludes.Add(dependencyLinks[i].GetFileName());
                    }
                    DebugWriter.WriteLine("contentdp", String.Format("Included dependency file: {0}", dependencyLinks[i].GetFileName()), 1);
                }

                DebugWriter.WriteLine("contentdp", String.Format("The relative link url is: {0}", dependencyLinks[i].FullLinkUrl), 1);
                string rootLevelFolder = null;

                // Split on '/' after the query string is removed. A leading slash makes token 0
                // empty, token 1 the top segment and the last token the file name.
                var linkUrlTokens = dependencyLinks[i].GetUrlWithoutQueryString().Split('/');

                var includedFolderName = new StringBuilder();

                // For example, "/assets/12/34/photo.jpg" gives ["", "assets", "12", "34",
                // "photo.jpg"]. Tokens 2 up to the one before last form "12\34", relative to the
                // link's root.
                if (linkUrlTokens.Length > 3)
                {
                    for (int j = 2; j < linkUrlTokens.Length - 1; j++)
                    {
                        if (j == 2)
                        {
                            includedFolderName.Append(linkUrlTokens[j]);
                        }
                        else
                        {
                            includedFolderName.Append("\\" + linkUrlTokens[j]);
                        }
                    }
                    if (!includedFolderNames.Contains(includedFolderName.ToString()))
                    {
                        includedFolderNames.Add(includedFolderName.ToString());
                        DebugWriter.WriteLine("contentdp", String.Format("{0} is an included folder.", includedFolderName.ToString()), 1);
                    }
                }
                else if (linkUrlTokens.Length == 3)
                {
                    rootLevelFolder = linkUrlTokens[1].ToLower();
                    DebugWriter.WriteLine("contentdp", String.Format("The file is directly under the root folder: {0}", rootLevelFolder), 1);
                }

                // Roots come from the link's own folder type, not from the folderToSync argument.
                var rootFolderNames = GetRootFolderNames(dependencyLinks[i].SpecialFolderType, profileActions);

                // When the link's folder type has no roots, the folder from a three-token URL
                // under the site paths is used instead. Without that folder the link is skipped and
                // the remaining links are still processed.
                if (rootFolderNames == null || rootFolderNames.Count == 0)
                {
                    if (String.IsNullOrEmpty(rootLevelFolder))
                    {
                        continue;
                    }
                    rootFolderNames = new List<FileSyncOrchestratorRootFolder>();
                    GenerateRootFolderNames(profileActions, profileActions.SitePath + "\\" + rootLevelFolder,
                        profileActions.RemoteSitePath + "\\" + rootLevelFolder, rootFolderNames);
                }

                var uniqueRootFolderPaths = rootFolderNames.Select(p => p.Path).Distinct().ToList();

                DebugWriter.WriteLine("contentdp", String.Format("{0} unique root folder paths from {1} root folders found.", uniqueRootFolderPaths.Count, rootFolderNames.Count), 1);

                // For a file directly under a root, the root itself is the included folder.
                // IncludedFolderContains then keeps only that root's ancestors, so all of its
                // subfolders are excluded unless another link includes them.
                if (includedFolderNames.Count == 0)
                {
                    for (int j = 0; j < uniqueRootFolderPaths.Count; j++)
                    {
                        if (!includedFolderNames.Contains(uniqueRootFolderPaths[j]))
                        {
                            includedFolderNames.Add(uniqueRootFolderPaths[j]);
                        }
                    }
                }
                else
                {
                    // Relative folders such as "12\34" become full paths under each distinct root.
                    includedFolderNames = GetCompleteIncludedFolderPaths(includedFolderNames, uniqueRootFolderPaths);
                }
                // ToList runs before AddRange, so the filter compares against the list as it was.
                // includedFolderNames holds no repeats, so nothing is added twice.
                masterIncludedFolders.AddRange(includedFolderNames.Where(p => !masterIncludedFolders.Contains(p)).ToList());

                GetAllSubFoldersForRootFolder(profileActions, allSubFolders, consideredRootFolders, rootFolderNames);
            }

            DebugWriter.WriteLine("contentdp", String.Format("Found {0} total sub folders with root folders.", allSubFolders.Count), 1);
            PopulateExcludedSubFoldersInScopeFilter(profileActions, masterIncludedFolders, allSubFolders);
        }
        
        /// <summary>
        /// True when an included path equals the folder's lowercased full name, equals it plus a
        /// trailing backslash, or contains it as a substring. For example, with
        /// "c:\site\assets\12\34" included, "c:\site\assets\12" is kept while "c:\site\assets\13"
        /// and "c:\site\assets\12\34\x" are not. A folder whose path is a text prefix of an
        /// included path, such as "c:\site\assets\1", is also kept.
        /// </summary>
        protected bool IncludedFolderContains(List<string> includedFolders, DirectoryInfo folder)
        {
            string allSubFolderFullName = folder.FullName.ToLower();
            if (includedFolders.Contains(allSubFolderFullName))
            {
                return true;
            }
            if (includedFolders.Exists(p => (p + "\\" == allSubFolderFullName || p == allSubFolderFullName || p.IndexOf(allSubFolderFullName) > -1 ) ))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Subfolders that do not match an included folder are turned into lowercased full paths,
        /// listed once, trimmed of a trailing backslash and appended to the existing
        /// SubdirectoryExcludes. Earlier entries such as ".svn" stay. This method assumes
        /// ScopeFilter is not null.
        /// </summary>
        protected void PopulateExcludedSubFoldersInScopeFilter(ISyncProfile profileActions, List<string> includedFolders, List<DirectoryInfo> allSubFolders)
        {
            var excludedSubDirectories = allSubFolders.Where(p => !IncludedFolderContains(includedFolders, p)).Select(p => p.FullName.ToLower()).Distinct().ToList();
            excludedSubDirectories = excludedSubDirectories.Distinct().ToList();

            if (excludedSubDirectories.Count > 0)
            {
                var excludedSubDirs = new StringBuilder();
                for (int i = 0; i < excludedSubDirectories.Count; i++)
                {
                    // The trim happens after the de-duplication, so "x\" and "x" can both end up
                    // as "x".
                    if (excludedSubDirectories[i].EndsWith("\\"))
                    {
                        excludedSubDirectories[i] = excludedSubDirectories[i].Substring(0, excludedSubDirectories[i].Length - 1);
                    }
                    excludedSubDirs.Append(excludedSubDirectories[i] + ",");
                }
                DebugWriter.WriteLine("contentdp", String.Format("The excluded sub folders are: {0}", excludedSubDirs), 1);
            }
            if (profileActions.ScopeFilter.SubdirectoryExcludes == null)
            {
                profileActions.ScopeFilter.SubdirectoryExcludes = new List<string>();
            }
            lock (profileActions.ScopeFilter.SubdirectoryExcludesSyncLock)
            {
                profileActions.ScopeFilter.SubdirectoryExcludes.AddRange(excludedSubDirectories);
            }
        }

        /// <summary>
        /// Adds every subfolder, at any depth, of each root to allSubFolders. consideredRootFolders
        /// is updated so a path already scanned is skipped on later calls that share the list.
        /// </summary>
        protected void GetAllSubFoldersForRootFolder(ISyncProfile profileActions, List<DirectoryInfo> allSubFolders, List<String> consideredRootFolders, List<FileSyncOrchestratorRootFolder> rootFolders)
        {
            for (int i = 0; i < rootFolders.Count; i++)
            {
                // A null IsRemote is treated as remote.
                if (rootFolders[i].IsRemote ?? true)
                {
                    if (!consideredRootFolders.Contains(rootFolders[i].Path))
                    {
                        DirectoryInfo[] remoteSubDirectories = null;
                        var remoteUrl = ServerUrlParser.GetSiteCommServiceUrl(profileActions.RemoteUrl);
                        // When the remote service URL points at this same server, the service
                        // class is called in-process rather than over the network.
                        if (EnvironmentHelper.IsLocalServerCall(remoteUrl))
                        {
                            remoteSubDirectories = new SiteCommunicationService().GetAllSubDirectories(rootFolders[i].Path, SearchOption.AllDirectories);
                        }
                        else
                        {
                            List<DirectoryInfo> remoteSubFolderList = SiteCommServiceHelper.GetRemoteSubFolders(rootFolders[i].Path, remoteUrl, SearchOption.AllDirectories);
                            remoteSubDirectories = remoteSubFolderList.ToArray();
                        }
                        if (remoteSubDirectories != null && remoteSubDirectories.Length > 0)
                        {
                            allSubFolders.AddRange(remoteSubDirectories);
                        }
                        // A remote root is marked as considered even when it returned no
                        // subfolders, so it is not asked again.
                        consideredRootFolders.Add(rootFolders[i].Path);
                    }
                }
                else
                {
                    // A local root is marked only when it exists. A missing one is checked again
                    // if it comes up in a later call.
                    if (!consideredRootFolders.Contains(rootFolders[i].Path) && Directory.Exists(rootFolders[i].Path))
                    {
                        allSubFolders.AddRange(new DirectoryInfo(rootFolders[i].Path).GetDirectories("*.*", SearchOption.AllDirectories));
                        consideredRootFolders.Add(rootFolders[i].Path);
                    }
                }
            }
        }
        /// <summary>
        /// Makes sure ScopeFilter and SubdirectoryExcludes exist and that ".svn" is excluded once.
        /// For asset-type folders and String, FileNameExcludes is replaced by the configured
        /// comma-separated list, which drops any file excludes already on the profile.
        /// </summary>
        protected void ConfigureParams(ISyncProfile profileActions, FolderToSync folderToSync)
        {
            if (profileActions.ScopeFilter == null)
            {
                profileActions.ScopeFilter = new EkFileSyncScopeFilter();
            }
            if (profileActions.ScopeFilter.SubdirectoryExcludes == null)
            {
                profileActions.ScopeFilter.SubdirectoryExcludes = new List<string>();
            }
            lock (profileActions.ScopeFilter.SubdirectoryExcludesSyncLock)
            {
                if (!profileActions.ScopeFilter.SubdirectoryExcludes.Contains(".svn"))
                {
                    profileActions.ScopeFilter.SubdirectoryExcludes.Add(".svn");
                }
            }

            if (folderToSync == FolderToSync.Assets ||
                folderToSync == FolderToSync.PrivateAssets ||
                folderToSync == FolderToSync.UploadedFiles ||
                folderToSync == FolderToSync.UploadedImages ||
                folderToSync == FolderToSync.AssetLibrary ||
                folderToSync == FolderToSync.String)
            {
                // The split list is stored as it is, so empty items from ",," stay until
                // RemoveInvalidScopeFilterValues removes them.
                profileActions.ScopeFilter.FileNameExcludes = new List<string>(CommonConfig.FileExtensionsExcludedFromFileSync().Split(','));
            }
        }

        /// <summary>
        /// Appends the work-area defaults without checking for ones already present, so each call
        /// adds another copy.
        /// </summary>
        protected void ConfigureParamsForWorkAreaSync(ISyncProfile profileActions)
        {
            if (profileActions.ScopeFilter == null)
            {
                profileActions.ScopeFilter = new EkFileSyncScopeFilter();
            }

            if (profileActions.ScopeFilter.FileNameExcludes == null)
            {
                profileActions.ScopeFilter.FileNameExcludes = new List<string>();
            }

            lock (profileActions.ScopeFilter.FileNameExcludesSyncLock)
            {
                profileActions.ScopeFilter.FileNameExcludes.AddRange(_workareaFileSyncDefaultExcludes.Split(','));
            }

            if (profileActions.ScopeFilter.SubdirectoryExcludes == null)
            {
                profileActions.ScopeFilter.SubdirectoryExcludes = new List<string>();
            }

            lock (profileActions.ScopeFilter.SubdirectoryExcludesSyncLock)
            {
                profileActions.ScopeFilter.SubdirectoryExcludes.AddRange(_workareaDirectorySyncDefaultExcludes.Split(','));
            }
        }

        
        /// <summary>
        /// Appends the template excludes. With SyncBin true, the CMS DLL names are excluded one by
        /// one and the bin folder is synced. With it false, the whole bin and app_globalresources
        /// folders are excluded instead.
        /// </summary>
        protected void ConfigureParamsForTemplatesSync(ISyncProfile profileActions)
        {
            if (profileActions.ScopeFilter == null)
            {
                profileActions.ScopeFilter = new EkFileSyncScopeFilter();
            }
            if (profileActions.ScopeFilter.SubdirectoryExcludes == null)
            {
                profileActions.ScopeFilter.SubdirectoryExcludes = new List<string>();
            }
            if (profileActions.ScopeFilter.FileNameExcludes == null)
            {
                profileActions.ScopeFilter.FileNameExcludes = new List<string>();
            }

            lock (profileActions.ScopeFilter.FileNameExcludesSyncLock)
            {
                profileActions.ScopeFilter.FileNameExcludes.AddRange(SyncEnumeration.TemplateExtensionExcludeList.Split(','));
            }
            if (profileActions.SyncBin)
            {
                lock (profileActions.ScopeFilter.FileNameExcludesSyncLock)
                {
                    profileActions.ScopeFilter.FileNameExcludes.AddRange(SyncEnumeration.CurrentCMSDllList.Split(','));
                }
            }

            // The two lists below differ only in bin and app_globalresources, which are excluded
            // just when SyncBin is false.
            if (!profileActions.SyncBin)
            {
                lock (profileActions.ScopeFilter.SubdirectoryExcludesSyncLock)
                {
                    profileActions.ScopeFilter.SubdirectoryExcludes.AddRange(".svn,workarea,assets,privateassets,uploadedfiles,uploadedimages,bin,app_webreferences,latestchanges,app_globalresources,obj,TellaraSyncStatus".Split(','));
                }
            }
            else
            {
                lock (profileActions.ScopeFilter.SubdirectoryExcludesSyncLock)
                {
                    profileActions.ScopeFilter.SubdirectoryExcludes.AddRange(".svn,workarea,assets,privateassets,uploadedfiles,uploadedimages,app_webreferences,latestchanges,obj,TellaraSyncStatus".Split(','));
                }
            }
        }

        /// <summary>
        /// Public entry that passes its arguments unchanged to the protected
        /// ConfigureParamsForContentDependencies, so code outside the class hierarchy can run it.
        /// </summary>
        public void TestConfigureParamsForContentDependencies(ISyncProfileActions profileActions, List<ContentDependencyLink> dependencyLinks, FolderToSync folderToSync)
        {
            ConfigureParamsForContentDependencies(profileActions, dependencyLinks, folderToSync);
        }
    }
}
