/*
 * Runs a template-only file sync between a local site and a remote site, plus the database status
 * updates and load-balancer follow-up that go with it. ExecuteSyncActivities copies the envelope's
 * profile into a new SyncProfileActions with only template syncing turned on, points the remote
 * URL at the file sync service and groups the criteria's file paths by folder. SyncTemplateFolders
 * then builds one cloned profile per folder, restricted to that folder's file names, and runs one
 * Synchronize call per folder, in parallel unless configuration disables it. The
 * skip-file-sync-changes parameter is set before the work and reset in a finally block.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Framework;
using System.Collections.Concurrent;
using System.IO;


namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// Orchestrates the process required to perform sync of FileSync entities like Templates.
    /// </summary>
    public class TemplateFileSyncProcessManager : IEntitySyncProcessManager<TemplateFileSyncEnvelope, TemplateFileSyncCriteria>
    {
        #region IEntitySyncProcessManager implementation
        /// <summary>
        /// Performs no checks on the envelope and always returns ProceedNormally.
        /// </summary>
        public EntitySyncValidationResult ValidateBeforeEntitySync(TemplateFileSyncEnvelope envelope)
        {
            return EntitySyncValidationResult.ProceedNormally;
        }

        /// <summary>
        /// Writes the profile's sync record only when updateSyncStatus is true, and always returns
        /// null, so no entity status ids come out of this step.
        /// </summary>
        public EntitySyncStatusIds UpdateSyncDetailsInDatabaseBeforeSyncRun(BasicSyncProfile profile, ISiteDBCommonData siteDbCommonData, bool updateSyncStatus)
        {
            if (updateSyncStatus)
            {
                LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(profile.SyncID, profile.LocalSiteConnString, profile.SitePath, profile);
            }
            return null;
        }

        public void UpdateSyncDetailsInDatabaseAfterSyncRun(BasicSyncProfile profile, EntitySyncStatusIds entitySyncStatusIds, ISiteDBCommonData siteDbCommonData, bool updateSyncStatus)
        {
            if (updateSyncStatus)
            {
                // Same update as on error below, but with an empty message; the three false flags
                // are passed as they stand in both places.
                LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(profile.SyncID, profile.LocalSiteConnString, "", false, false, false, profile.SitePath, profile);
            }
        }

        public void UpdateSyncDetailsInDatabaseOnError(BasicSyncProfile profile, Exception ex, bool updateSyncStatus)
        {
            if (updateSyncStatus)
            {
                // Records the exception's message text against the profile's sync record.
                LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(profile.SyncID, profile.LocalSiteConnString, ex.Message, false, false, false, profile.SitePath, profile);
            }
        }

        /// <summary>
        /// Replaces envelope.SyncProfile with a template-only copy before syncing, so after this
        /// returns the caller's envelope holds that copy, not the profile it passed in.
        /// </summary>
        public void ExecuteSyncActivities(TemplateFileSyncEnvelope envelope, bool? hasJallavikScope, SiteConfigurationData remoteSiteConfigData, SiteConfigurationData siteConfigData, ref bool enableLoadBalanceWatchersExecuted, ref bool pauseContinueIndexingExecuted, bool executePreSyncLoadBalancerActions)
        {
            if (executePreSyncLoadBalancerActions)
            {
                ExecutePreSyncLoadBalancerActions(envelope.SyncProfile, ref enableLoadBalanceWatchersExecuted, ref pauseContinueIndexingExecuted);
            }

            // Copies the incoming profile's paths, connection strings, policies and timing into a
            // fresh object; the fields below fill in what the initializer leaves out.
            var profile = new SyncProfileActions()
            {
                AssetLibraryPath = envelope.SyncProfile.AssetLibraryPath,
                AssetsPath = envelope.SyncProfile.AssetsPath,
                ConflictResolutionPolicy = envelope.SyncProfile.ConflictResolutionPolicy,
                IsRemoteSite = envelope.SyncProfile.IsRemoteSite,
                LocalSiteConnString = envelope.SyncProfile.LocalSiteConnString,
                PrivateAssetsPath = envelope.SyncProfile.PrivateAssetsPath,
                RemoteAssetLibraryPath = envelope.SyncProfile.RemoteAssetLibraryPath,
                RemoteAssetsPath = envelope.SyncProfile.RemoteAssetsPath,
                RemotePrivateAssetsPath = envelope.SyncProfile.RemotePrivateAssetsPath,
                RemoteSiteConnString = envelope.SyncProfile.RemoteSiteConnString,
                RemoteSitePath = envelope.SyncProfile.RemoteSitePath,
                RemoteUploadedFilesPath = envelope.SyncProfile.RemoteUploadedFilesPath,
                RemoteUploadedImagesPath = envelope.SyncProfile.RemoteUploadedImagesPath,
                RemoteUrl = envelope.SyncProfile.RemoteUrl,
                RemoteWorkareaPath = envelope.SyncProfile.RemoteWorkareaPath,
                ScopeFilter = envelope.SyncProfile.ScopeFilter,
                SitePath = envelope.SyncProfile.SitePath,
                SiteUrl = envelope.SyncProfile.SiteUrl,
                SyncDirection = envelope.SyncProfile.SyncDirection,
                SyncStartTime = envelope.SyncProfile.SyncStartTime,
                UploadedFilesPath = envelope.SyncProfile.UploadedFilesPath,
                UploadedImagesPath = envelope.SyncProfile.UploadedImagesPath,
                WorkareaPath = envelope.SyncProfile.WorkareaPath,
                Recursive = envelope.SyncProfile.Recursive,
                IsLoadBalancedCall = envelope.SyncProfile.IsLoadBalancedCall,
                SyncID = envelope.SyncProfile.SyncID,
            };

            // Rewrites the URL in place on the envelope's profile, e.g.
            // ".../Jallavik.Sync.SyncServices/SiteCommunicationService2.svc" becomes
            // ".../Jallavik.Sync.SyncServices/FileSyncService2.svc"; the match is case-sensitive
            // and a URL without that text is left unchanged.
            envelope.SyncProfile.RemoteUrl = envelope.SyncProfile.RemoteUrl.Replace("Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", "Jallavik.Sync.SyncServices/FileSyncService2.svc");
            // Needed because the initializer above captured the URL before it was rewritten.
            profile.RemoteUrl = envelope.SyncProfile.RemoteUrl;

            profile.IsSiteLoadBalanced = envelope.SyncProfile.IsSiteLoadBalanced;
            profile.IsRemoteSiteLoadBalanced = envelope.SyncProfile.IsRemoteSiteLoadBalanced;

            profile.SyncOriginalDirection = envelope.SyncProfile.SyncOriginalDirection;
            profile.RemoteServerName = envelope.SyncProfile.RemoteServerName;
            // Turns off every folder kind except templates, so downstream sync code sees a
            // templates-only profile.
            profile.SyncAssets = false;
            profile.SyncPrivateAssets = false;
            profile.SyncTemplates = true;
            profile.SyncWorkArea = false;
            profile.SyncUploadedFiles = false;
            profile.SyncUploadedImages = false;
            // The source server is always the local host name, whatever the incoming profile said.
            profile.SourceServerName = Jallavik.WindowsServices.Common.ServiceConfiguration.GetHostName();
            profile.IsDestination = false;
            profile.IsDownloadUpload = envelope.SyncProfile.IsDownloadUpload;
            profile.ConflictResolutionPolicyUp = envelope.SyncProfile.ConflictResolutionPolicyUp;

            // Guarantees a filter and an exclude list exist, since the lock and Clear below
            // dereference both.
            if (profile.ScopeFilter == null)
            {
                profile.ScopeFilter = new Jallavik.FileSync.Common.EkFileSyncScopeFilter();
            }
            if (profile.ScopeFilter.SubdirectoryExcludes == null)
            {
                profile.ScopeFilter.SubdirectoryExcludes = new List<string>();
            }
                
            // Drops any excludes carried over from the incoming profile before the fixed set is
            // added; SubdirectoryExcludesSyncLock guards every change to this list.
            lock (profile.ScopeFilter.SubdirectoryExcludesSyncLock)
            {
                profile.ScopeFilter.SubdirectoryExcludes.Clear();
            }

            // SyncBin is not set from the envelope's profile in the initializer, so this reads the
            // new object's own value; the two exclude lists differ only in "bin", which is
            // excluded when SyncBin is false.
            if (!profile.SyncBin)
            {
                
                lock (profile.ScopeFilter.SubdirectoryExcludesSyncLock)
                {
                    profile.ScopeFilter.SubdirectoryExcludes.AddRange("workarea,assets,privateassets,uploadedfiles,uploadedimages,bin,app_webreferences,latestchanges,app_globalresources,obj,TellaraSyncStatus".Split(','));
                }
            }
            else
            {
                lock (profile.ScopeFilter.SubdirectoryExcludesSyncLock)
                {
                    profile.ScopeFilter.SubdirectoryExcludes.AddRange("workarea,assets,privateassets,uploadedfiles,uploadedimages,app_webreferences,latestchanges,app_globalresources,obj,TellaraSyncStatus".Split(','));
                }
            }      

            // Carries the request state over so status writes on the new profile go to the same
            // request.
            profile.SetRequestState(envelope.SyncProfile.RequestState);

            // From here on every call works with the template-only copy.
            envelope.SyncProfile = profile;
          

            try
            {
                // Paired with the reset in the finally block, so the parameter is undone even when
                // the sync throws.
                CoreSyncHelper.SetParamValueForSkipFileSyncChanges(envelope.SyncProfile);

                // Started is logged here; Ended is logged only on success and Errored in the catch
                // block.
                SyncCommLogger.LogFolderSyncStatus(envelope.SyncProfile, FolderToSync.Templates, FileSyncStatus.Started, "", envelope.SyncProfile.SitePath);
                // Starts empty; SyncTemplateFolders adds the lowercased name of every file from
                // every folder, so this profile ends with the union of all folders' names.
                envelope.SyncProfile.ScopeFilter.FileNameIncludes = new List<string>();
                // Get the list of folder chnages
                var skippedChangeListLookUp = new Dictionary<FolderToSync, FileSyncStatusInfoList>();
                Dictionary<string, List<string>> uniqueFolderList = null;
                Dictionary<string, List<string>> sourceTargetPathLookUp = new Dictionary<string, List<string>>();

                // Yields a lookup keyed by folder path whose values are the file paths in that
                // folder; SyncTemplateFolders uses the key as the local folder and the values as
                // files.
                uniqueFolderList = SynchronizeFileHelper.GetUniqueFolderLookUpForFileList(envelope.Criteria.LocalFilePaths);

                // Because sourceTargetPathLookUp starts empty and the source keys are already
                // unique, every entry takes the Add branch and the result holds the same lists as
                // uniqueFolderList.
                if (uniqueFolderList != null && uniqueFolderList.Count > 0)
                {
                    foreach (var kvpItemUnique in uniqueFolderList)
                    {
                        if (sourceTargetPathLookUp.ContainsKey(kvpItemUnique.Key))
                        {
                            sourceTargetPathLookUp[kvpItemUnique.Key].AddRange(kvpItemUnique.Value);
                        }
                        else
                        {
                            sourceTargetPathLookUp.Add(kvpItemUnique.Key, kvpItemUnique.Value);
                        }
                        
                    }
                 
                }           


                // Receives one FileSyncResult per synced folder, in folder order.
                var results = new List<FileSyncResult>();


                /* Sync Template Folder */

                // Create a new FileSyncProfile based on the original, but only for Template content
                SyncTemplateFolders(envelope, skippedChangeListLookUp, sourceTargetPathLookUp, results);

                // Retry for skipped files
                FileSyncRetryProcessManager.RetrySyncForSkippedFiles(envelope.SyncProfile, remoteSiteConfigData, siteConfigData, skippedChangeListLookUp);

                SyncCommLogger.LogFolderSyncStatus(envelope.SyncProfile, FolderToSync.Templates, FileSyncStatus.Ended, "", envelope.SyncProfile.SitePath);

            }
            catch (Exception ex)
            {
                // Logs and rethrows with the original stack, after which the finally block still
                // resets the skip parameter.
                ConsoleWriter.WriteLine(ex);
                SyncCommLogger.LogFolderSyncStatus(envelope.SyncProfile, FolderToSync.Templates, FileSyncStatus.Errored, ex.Message, envelope.SyncProfile.SitePath);
                throw;
            }
            finally
            {
                CoreSyncHelper.ResetParamValueForSkipFileSyncChanges(envelope.SyncProfile);
            }
        }

        /// <summary>
        /// Turns each folder entry into a FileSyncParams carrying its own cloned profile, runs all
        /// folder syncs, then gathers results and skipped changes in folder order; any exception,
        /// such as Directory.GetDirectories throwing for a folder missing on disk, reaches
        /// ExecuteSyncActivities' catch block.
        /// </summary>
        private static void SyncTemplateFolders(TemplateFileSyncEnvelope envelope, Dictionary<FolderToSync, FileSyncStatusInfoList> skippedChangeListLookUp, Dictionary<string, List<string>> uniqueFolderFilesLookUp, List<FileSyncResult> results)
        {
            List<FileSyncParams> fileSyncParms = new List<FileSyncParams>();

            foreach (var kvpItem in uniqueFolderFilesLookUp)
            {
                // Folders with a null or empty file list get no params and are not synced.
                if (kvpItem.Value != null && kvpItem.Value.Count > 0)
                {
                    // The remote folder comes from the first file only: with SitePath "C:\site",
                    // RemoteSitePath "D:\remote" and file "C:\site\tpl\a.aspx", this gives
                    // "D:\remote\tpl\a.aspx", whose directory "D:\remote\tpl" becomes the remote
                    // folder below; a path not containing SitePath stays local.
                    string remotePath = kvpItem.Value[0].Replace(envelope.SyncProfile.SitePath, envelope.SyncProfile.RemoteSitePath);
                    // Each folder gets its own clone, and any file name includes already on it are
                    // cleared so only this folder's names are listed.
                    SyncProfileActions profileActions = envelope.SyncProfile.Clone(envelope.SyncProfile.RequestState) as SyncProfileActions;
                    if (profileActions != null
                        && profileActions.ScopeFilter != null
                        && profileActions.ScopeFilter.FileNameIncludes.Count > 0)
                    {
                        profileActions.ScopeFilter.FileNameIncludes.Clear();
                    }

                    for (int i = 0; i < kvpItem.Value.Count; i++)
                    {
                        // Names are lowercased, e.g. "C:\site\tpl\Main.Master" gives
                        // "main.master", and the Contains checks keep each list free of
                        // duplicates.
                        string fileNameWithExt = (System.IO.Path.GetFileName(kvpItem.Value[i])).ToLower();
                        lock (profileActions.ScopeFilter.FileNameIncludesSyncLock)
                        {
                            if (!profileActions.ScopeFilter.FileNameIncludes.Contains(fileNameWithExt))
                            {
                                profileActions.ScopeFilter.FileNameIncludes.Add(fileNameWithExt);
                            }
                        }

                        // The envelope's profile also collects the name, under its own lock, since
                        // several folders add to the same list.
                        lock (envelope.SyncProfile.ScopeFilter.FileNameIncludesSyncLock)
                        {
                            if (!envelope.SyncProfile.ScopeFilter.FileNameIncludes.Contains(fileNameWithExt))
                            {
                                envelope.SyncProfile.ScopeFilter.FileNameIncludes.Add(fileNameWithExt);
                            }
                        }
                    }

                    // The local folder must exist on disk, because Directory.GetDirectories on it
                    // is called next.
                    FileSyncParams fileSyncParam = new FileSyncParams();
                    fileSyncParam.LocalFolderPath = kvpItem.Key;
                    fileSyncParam.RemoteFolderPath = Path.GetDirectoryName(remotePath);
                    //Exclude directories
                    string[] subDirectories = Directory.GetDirectories(fileSyncParam.LocalFolderPath);
                    // Each immediate subdirectory, as a full path from Directory.GetDirectories,
                    // is appended to the clone's excludes; a folder with no subdirectories leaves
                    // the list untouched.
                    if (subDirectories.Length > 0 && profileActions !=null && profileActions.ScopeFilter !=null)
                    {
                        if (profileActions.ScopeFilter.SubdirectoryExcludes == null)
                        {
                            profileActions.ScopeFilter.SubdirectoryExcludes = new List<string>();
                        }
                        foreach (string subDir in subDirectories)
                        {
                            profileActions.ScopeFilter.SubdirectoryExcludes.Add(subDir);
                        } 
                    }

                    fileSyncParam.SyncProfile = profileActions;
                    fileSyncParms.Add(fileSyncParam);
                }
            }
            {
                var resultsFolderBased = new List<FileSyncResult>();
                {

                    // One closure per folder; results are preallocated so each closure writes only
                    // its own index and no two tasks share a slot.
                    var tasks = new List<Action>();
                    {
                        for (int i = 0; i < fileSyncParms.Count; i++)
                        {
                            var result = new FileSyncResult();
                            resultsFolderBased.Add(result);
                            // The loop variable and the folder's values are copied into locals
                            // because a for-loop variable is shared across iterations, and the
                            // closures would otherwise all read its final value.
                            int resultIndex = i;
                            string localFolderPath = fileSyncParms[i].LocalFolderPath;
                            string remoteFolderPath = fileSyncParms[i].RemoteFolderPath;
                            SyncProfileActions profileActions = fileSyncParms[i].SyncProfile;

                            tasks.Add(() =>
                            {
                                DebugWriter.WriteLine("filesync", string.Format("---------- Going to Sync Template Folder {0} ----------", localFolderPath));
                                // A new orchestrator is created for each folder, so the tasks
                                // share no orchestrator instance.
                                resultsFolderBased[resultIndex] = FileSyncOrchestrationManager.CreateOrchestrator().Synchronize(
                                    localFolderPath,
                                    remoteFolderPath,
                                    profileActions,
                                    FolderToSync.Templates,
                                    null);
                                DebugWriter.WriteLine("filesync", string.Format("---------- Completed Syncing Template Folder {0} ----------", localFolderPath));
                            });
                        }
                        {
                            // Runs the closures through WorkParallelizer at lowest thread priority
                            // unless configuration disables folder parallelization.
                            if (!CommonConfig.DisableFolderSyncParallelization())
                            {
                                WorkParallelizer.ExecuteInParallel(tasks, System.Threading.ThreadPriority.Lowest, true);
                            }
                            else
                            {
                                // Sequential fallback runs the folders in list order on the
                                // current thread.
                                for (var i = 0; i < tasks.Count; i++)
                                {
                                    tasks[i]();
                                }
                            }
                            {
                                // Results are copied from the preallocated slots in the same order
                                // as fileSyncParms.
                                for (var i = 0; i < fileSyncParms.Count; i++)
                                {
                                    results.Add(resultsFolderBased[i]);


                                    // Each call passes that folder's own profile, together with
                                    // the full results list gathered so far.
                                    FileSyncRetryProcessManager.CollectSkippedSyncChanges(FolderToSync.Templates, skippedChangeListLookUp, fileSyncParms[i].SyncProfile, results);
                                }
                            }
                        }
                    }

                }
            }
        }

        void ExecutePreSyncLoadBalancerActions(BasicSyncProfile profile, ref bool enableLoadBalanceWatchersExecuted, ref bool pauseContinueIndexingExecuted)
        {
        }

        #endregion

        #region IEntitySyncProcessManager implementation: Hacks

        /// <summary>
        /// Runs only when this is not itself a load-balanced call, the file sync provider is
        /// enabled, and at least one of the two sites is load balanced; otherwise it logs the
        /// reason and returns.
        /// </summary>
        public void ExecutePostSyncLoadBalancerActions(SyncProfileActions profile, List<TemplateFileSyncCriteria> criteria, bool syncsFiles, SyncDirection originalSyncDirection)
        {
            if (!profile.IsLoadBalancedCall && !SyncEnumeration.DisableFileSyncProvider)
            {
                if (profile.IsSiteLoadBalanced || profile.IsRemoteSiteLoadBalanced)
                {
                    SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.LoadBalance, profile.RequestState.StatusInfo, StatusType.Info);
                    var loadParams = new LoadBalancerParameters();
                    // The load-balanced call gets a clone marked local, non-remote and
                    // templates-only, with this profile's direction and request state.
                    loadParams.Profile = profile.Clone(profile.RequestState) as SyncProfileActions;
                    loadParams.Profile.SyncDirection = profile.SyncDirection;
                    loadParams.Profile.IsRemoteSite = false;
                    loadParams.AllDocsReIndex = false;
                    loadParams.SyncType = SyncType.Template;
                    loadParams.RemoteAddress = profile.RemoteServerName;
                    loadParams.IsLocalCall = true;
                    loadParams.Profile.SetSyncAllFolders(false);
                    loadParams.Profile.SyncTemplates = true;
                    loadParams.SyncDirection = profile.SyncDirection;
                    loadParams.Profile.SetRequestState(profile.RequestState);
                    var folderPaths = new List<string>();
                    // Gathers every criterion's local file paths; Distinct then drops exact
                    // duplicate strings, so ["a","b"] and ["b","c"] give ["a","b","c"].
                    for (var i = 0; i < criteria.Count; i++)
                    {
                        folderPaths.AddRange(criteria[i].LocalFilePaths);                        
                    }

                    loadParams.CommonFolderPaths = folderPaths.Distinct().Select(p => p).ToList();                   

                    try
                    {
                        // Set and reset around the remote call, so the reset happens even if the
                        // call throws.
                        CoreSyncHelper.SetParamValueForSkipFileSyncChanges(loadParams);
                        var syncService = new SyncLoadBalanceService();
                        syncService.MakeLoadbalancedSyncCall(loadParams);
                        // EndLoadBalanceSync is saved only when the load-balanced call returns
                        // without throwing.
                        SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.EndLoadBalanceSync, profile.RequestState.StatusInfo, StatusType.Info);
                    }
                    finally
                    {
                        CoreSyncHelper.ResetParamValueForSkipFileSyncChanges(loadParams);
                    }
                }
                else
                {
                    DebugWriter.WriteLine("loadbalance", "Skipping LB because profile.IsSiteLoadBalanced=false AND profile.IsRemoteSiteLoadBalanced=false");
                    return;
                }
            }
            else
            {
                DebugWriter.WriteLine("loadbalance", "Skipping LB because profile.IsLoadBalancedCall=false OR DisableFileSyncProvider=true");
                return;
            }

            
        }

        /// <summary>
        /// Template sync offers no scheduled content refresh, so this always throws
        /// NotSupportedException.
        /// </summary>
        public void ExecuteContentScheduleRefresh(SyncCommunicationScheduledService service, SyncProfileActions profileActions)
        {
            throw new NotSupportedException();
        }

        #endregion

        /// <summary>
        /// Holds one folder's sync job: the local folder, the matching remote folder, and the
        /// cloned profile that limits it to that folder's files.
        /// </summary>
        internal class FileSyncParams
        {
            internal string LocalFolderPath { get; set; }
            internal string RemoteFolderPath { get; set; }
            internal SyncProfileActions SyncProfile { get; set; }
        }

    }
}
