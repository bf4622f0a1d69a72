/*
 * Runs one content sync job: it decides whether the job may proceed, runs a database sync of the
 * selected content, then syncs the matching files on disk and drives load-balancer steps before
 * and after. ExecuteSyncActivities reads the site version and picks one of two routes. The newer
 * route collects each item's dependencies into one list, runs a single database sync over all of
 * them, and then syncs the dependent files. The older route syncs only the selected items and
 * whole upload or asset folders. The field _folderTypesSynced carries the folder types each route
 * touched into the load-balancer steps, so it must be filled before
 * ExecutePreSyncLoadBalancerActions or ExecutePostSyncLoadBalancerActions runs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.FileSync.Common;
using Jallavik.Sync.SyncServices;
using Jallavik.DbSync.Core;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// The validation, database status, sync and load-balancer methods are called separately, and
    /// each instance keeps its own folder-type state, so the pre- and post-sync load-balancer calls
    /// only see folders recorded by an earlier ExecuteSyncActivities on the same instance.
    /// </summary>
    public class ContentSyncProcessManager : IEntitySyncProcessManager<ContentSyncEnvelope, ContentSyncCriteria>
    {
        /// <summary>
        /// Folder types touched by the last sync run. The pre-sync load-balancer steps read it, and
        /// the post-sync step uses it to set the per-folder flags. The v8.6 route replaces the
        /// whole list, while the pre-v8.6 route appends to it.
        /// </summary>
        private List<FolderToSync> _folderTypesSynced = new List<FolderToSync>();

        public List<FolderToSync> FoldersTypesSynced
        {
            get
            {
                // Returns the live list, not a copy. A reference taken before the v8.6 route runs
                // keeps pointing at the old list, because that route assigns a new list to the
                // field.
                return _folderTypesSynced;
            }
        }

        public EntitySyncValidationResult ValidateBeforeEntitySync(ContentSyncEnvelope envelope)
        {
            // validate sync job is IN Database sync mode

            if(envelope.GlobalFlagValidated.HasValue)
            {
                // A global flag of true skips every later check. A value of false or null falls
                // through to the profile checks below.
                if(envelope.GlobalFlagValidated.Value)
                {
                    return EntitySyncValidationResult.ProceedNormally;
                }
            }

            // With no profile there is nothing to check, so the job proceeds. That is the else
            // branch at the end.
            if (envelope.SyncProfile != null )
            {
                // Content sync needs the database part of the profile enabled. Without it a
                // warning is saved to the request's status list and this entity's sync is
                // cancelled.
                if (envelope.SyncProfile.SyncDatabase == false)
                {
                    // show warning message that content sync requires database in send/sync mode
                    SyncStatusInfoList.SaveSyncInformation(
                     envelope.SyncProfile, SyncStatusCode.DatabaseSyncModeRequiredForContentSync, envelope.RequestState.StatusInfo, StatusType.Warning);
                    return EntitySyncValidationResult.CancelEntitySync;
                }
                else
                {
                    // Unless configuration turns this check off, only Bidirectional or Send
                    // direction passes. Any other direction saves a warning and cancels.
                    if (false == CommonConfig.DisableDirectionalSyncValidationForBackgroundContentSync() &&
                        envelope.SyncProfile.SyncDirection != SyncDirection.Bidirectional &&
                        envelope.SyncProfile.SyncDirection != SyncDirection.Send)
                    {
                        // show warning message that content sync requires database in send/sync mode
                        SyncStatusInfoList.SaveSyncInformation(
                         envelope.SyncProfile, SyncStatusCode.DatabaseEsyncDirectionRequiredForContentSync, envelope.RequestState.StatusInfo, StatusType.Warning);
                        return EntitySyncValidationResult.CancelEntitySync;
                    }
                }

                // The multi-site folder check runs first. If it cancels, the parent-folder check
                // is never run.
                EntitySyncValidationResult result = PackagedContentsValidator.ValidateContentFoldersForMultiSite(envelope);
                if (result == EntitySyncValidationResult.CancelEntitySync)
                {
                    return EntitySyncValidationResult.CancelEntitySync;
                }

                EntitySyncValidationResult result1 = PackagedContentsValidator.ValidateContentFolderParents(envelope);
                if (result1 == EntitySyncValidationResult.CancelEntitySync)
                {
                    return EntitySyncValidationResult.CancelEntitySync;
                }

                // None and ProceedNormally both count as a plain pass and come back as
                // ProceedNormally. Any other non-cancel value is passed up, and the multi-site
                // result wins over the parent result. For example, None plus ProceedNormally gives
                // ProceedNormally, and None plus some other value X gives X.
                if (result == EntitySyncValidationResult.None || result == EntitySyncValidationResult.ProceedNormally)
                {
                    if (result1 == EntitySyncValidationResult.None || result1 == EntitySyncValidationResult.ProceedNormally)
                    {
                        return EntitySyncValidationResult.ProceedNormally;
                    }
                    return result1;
                }
                return result;
            }
            else
            {
                return EntitySyncValidationResult.ProceedNormally;
            }

        }

        /// <summary>
        /// Writes the profile row only when updateSyncStatus is set, and always writes the
        /// per-entity status rows. The ids returned here are the ones
        /// UpdateSyncDetailsInDatabaseAfterSyncRun expects back after the run.
        /// </summary>
        public EntitySyncStatusIds UpdateSyncDetailsInDatabaseBeforeSyncRun(BasicSyncProfile profile, ISiteDBCommonData siteDbCommonData, bool updateSyncStatus)
        {
            if (updateSyncStatus)
                LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(profile.SyncID, profile.LocalSiteConnString, profile.SitePath, profile);
            return LastSyncRunResultsUpdateHandler.UpdateEntitySyncStatusInDBBeforeSyncRun(profile, siteDbCommonData);
        }

        public void UpdateSyncDetailsInDatabaseAfterSyncRun(BasicSyncProfile profile, EntitySyncStatusIds entitySyncStatusIds, ISiteDBCommonData siteDbCommonData, bool updateSyncStatus)
        {
            // This uses the same overload as the error path, with an empty message. The error path
            // puts the exception text in that slot instead.
            if (updateSyncStatus)
                LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(profile.SyncID, profile.LocalSiteConnString, string.Empty
                    , false, false, false, profile.SitePath, profile);
            LastSyncRunResultsUpdateHandler.UpdateEntitySyncStatusInDBAfterSyncRun(profile, entitySyncStatusIds, siteDbCommonData);
        }

        /// <summary>
        /// On failure only the profile row is updated, and only when updateSyncStatus is set. The
        /// per-entity status rows are left as they are.
        /// </summary>
        public void UpdateSyncDetailsInDatabaseOnError(BasicSyncProfile profile, Exception ex, bool updateSyncStatus)
        {
            if (updateSyncStatus)
                LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(profile.SyncID, profile.LocalSiteConnString, ex.Message
                , false, false, false, profile.SitePath, profile);
        }

        /// <summary>
        /// Runs two steps only when the profile allows remote load balancing. First it stops the
        /// load-balance watchers on all servers, then it sends a pause command to the remote
        /// server, both built from _folderTypesSynced. The ref flags report which steps finished.
        /// The watcher flag is set before the command is tried, so if SendCommand throws, the
        /// caller sees true for watchers and false for indexing. The exception is logged, saved as
        /// an error status and rethrown.
        /// </summary>
        private void ExecutePreSyncLoadBalancerActions(SyncProfileActions profile,
                                                               ref bool enableLoadBalanceWatchersExecuted,
                                                               ref bool pauseContinueIndexingExecuted)
        {
            if (profile.AllowFileLoadBalancingOnRemoteServersDuringESync())
            {
                LoadBalancerController.EnableOrDisableLBOnAllServersLBToRemoteServer(new SyncProfileActions(profile), false, _folderTypesSynced);
                enableLoadBalanceWatchersExecuted = true;
                DebugWriter.WriteLine("esync", "Stopped load balance watchers");

                try
                {
                    SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.StartingContentLoadBalancerCommand, profile.RequestState.StatusInfo, StatusType.Detail);
                    LoadBalancerController.SendCommand(profile.RemoteUrl, profile.RemoteServerName, false, profile.GetLoadBalancingProfile(_folderTypesSynced));
                    pauseContinueIndexingExecuted = true;

                    // After the command succeeds, the remote URL is pointed from the site
                    // communication service to the data sync service. This change stays on the
                    // profile object, and RunFileSyncForAllDependencies later swaps that data sync
                    // path for the file sync service. If the first path is not in the URL, Replace
                    // leaves it unchanged.
                    profile.RemoteUrl = profile.RemoteUrl.Replace("Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", "Jallavik.DbSync.Service/DataSyncService.svc");
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex, profile, enableLoadBalanceWatchersExecuted, pauseContinueIndexingExecuted);
                    SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.Ok, profile.RequestState.StatusInfo, StatusType.Error, string.Empty, ex.Message);
                    throw;
                }

                DebugWriter.WriteLine("esync", "Stopped Load Balancer Indexing");
            }
        }

        public void ExecutePostSyncLoadBalancerActions(SyncProfileActions profile,
                                                          List<ContentSyncCriteria> criteria,
                                                          bool syncsFiles,
                                                          SyncDirection originalSyncDirection)
        {
            // The configuration check runs first, with its argument set to true. If configuration
            // blocks the remote call, an info status is saved and nothing else happens.
            if (!profile.ConfigurationAllowsFileLoadBalancingOnRemoteServersDuringESync(true))
            {
                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.ConfigSettingsPreventsRemotingLoadBalancingESyncCall, profile.RequestState.StatusInfo, StatusType.Info);
                DebugWriter.WriteLine("esync", "Skipping as per configuration.");
                return;
            }

            // The call only runs when this instance recorded at least one synced folder type and
            // the profile allows remote load balancing. An empty _folderTypesSynced means no call
            // is made.
            if (_folderTypesSynced.Count > 0 && profile.AllowFileLoadBalancingOnRemoteServersDuringESync())
            {
                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.ExecutingESyncServiceLoadBalancerArguments, profile.RequestState.StatusInfo, StatusType.Detail);

                // Folder paths from the criteria are deduplicated, so several items in one folder
                // produce one path entry. The original sync direction is passed through rather
                // than the profile's current direction.
                LoadBalancerParameters lbParms = LoadBalanceHelper.CreateContentSyncLoadBalanceParams(
                                                                                    profile,
                                                                                    criteria.Select(p => p.FolderPath).Distinct().ToList(),
                                                                                    originalSyncDirection);

                lbParms.Profile.SetRequestState(profile.RequestState);
                // Each folder flag on the load-balance profile is true only if that type was
                // recorded during the run. Templates and work area are always switched off for
                // this call.
                lbParms.Profile.SyncAssetLibrary = _folderTypesSynced.Contains(FolderToSync.AssetLibrary);
                lbParms.Profile.SyncAssets = _folderTypesSynced.Contains(FolderToSync.Assets);
                lbParms.Profile.SyncPrivateAssets = _folderTypesSynced.Contains(FolderToSync.PrivateAssets);
                lbParms.Profile.SyncTemplates = false;
                lbParms.Profile.SyncUploadedFiles = _folderTypesSynced.Contains(FolderToSync.UploadedFiles);
                lbParms.Profile.SyncUploadedImages = _folderTypesSynced.Contains(FolderToSync.UploadedImages);
                lbParms.Profile.SyncWorkArea = false;
                lbParms.SyncType = SyncType.EsyncSync;

                try
                {
                    // Due to recent requirement of not executing database sync in preview mode for load-
                    // balanced call, if SkipFileSyncChanges ( i.e. preview mode ) is true, we set a param to false
                    // so that database sync does not use preview mode.
                    CoreSyncHelper.SetParamValueForSkipFileSyncChanges(lbParms);

                    DebugWriter.WriteLine("esync", "---------- Started load balance call ----------");
                    new SyncLoadBalanceService().MakeLoadbalancedSyncCall(lbParms);
                    DebugWriter.WriteLine("esync", "---------- Completed load balance call ----------");
                }
                finally
                {
                    CoreSyncHelper.ResetParamValueForSkipFileSyncChanges(lbParms);
                }

                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.SkippedCallForESyncServiceLoadBalancerArguments, profile.RequestState.StatusInfo, StatusType.Detail);
            }
        }

        public void ExecuteSyncActivities(ContentSyncEnvelope envelope,
                                          bool? hasJallavikScope,
                                          SiteConfigurationData remoteSiteConfigData,
                                          SiteConfigurationData siteConfigData,
                                          ref bool enableLoadBalanceWatchersExecuted,
                                          ref bool pauseContinueIndexingExecuted,
                                          bool executePreSyncLoadBalancerActions)
        {
            // A missing config or an empty version string ends the run quietly with only a debug
            // line. No database or file sync happens.
            if (siteConfigData == null || string.IsNullOrEmpty(siteConfigData.Version))
            {
                DebugWriter.WriteLine("esync", "Exiting Content Sync, could not determine site version. [1]");
                return;
            }

            // Splits the version on dots and needs at least major and minor. For example, "8.7.2"
            // gives major 8 and minor 7, which takes the v8.6 route. "9" alone has one part and
            // ends the run, and "8.x" fails the parse and ends it too.
            string[] verComponents = siteConfigData.Version.ToLower().Split('.');
            if (verComponents == null || verComponents.Length == 0 || verComponents.Length < 2)
            {
                DebugWriter.WriteLine("esync", "Exiting Content Sync, could not determine site version. [2]");
                return;
            }

            int major = 0;
            int minor = 0;
            int subMinor = 0;

            if (!int.TryParse(verComponents[0], out major))
            {
                DebugWriter.WriteLine("esync", "Exiting Content Sync, could not determine site version. [3]");
                return;
            }

            if (!int.TryParse(verComponents[1], out minor))
            {
                DebugWriter.WriteLine("esync", "Exiting Content Sync, could not determine site version. [4]");
                return;
            }
            // A third part that does not parse is only logged. subMinor stays 0 and the run goes
            // on.
            if (verComponents.Length > 2 && !int.TryParse(verComponents[2], out subMinor))
            {
                DebugWriter.WriteLine("esync", "Could not determine site sub minor version. [4]");
            }
            
            // For 8.0 to 8.5 the install build string decides the route. A missing string, fewer
            // than five dot parts, an empty or non-numeric last part, or a last number below 500
            // each go straight to the pre-v8.6 route. For example, "1.2.3.4.499" gives a build
            // number of 499 and takes that route.
            if(major == 8 && minor < 6)
            {
                if (string.IsNullOrEmpty(siteConfigData.VersionInstallBuild))
                {
                    DebugWriter.WriteLine("esync", "Content Sync Process will be that of pre-v8.6W");
                    RunContentSyncV85(envelope, hasJallavikScope, remoteSiteConfigData, siteConfigData, ref enableLoadBalanceWatchersExecuted, ref pauseContinueIndexingExecuted, executePreSyncLoadBalancerActions);
                    return;
                }
                
                verComponents = siteConfigData.VersionInstallBuild.ToLower().Split('.');

                if (verComponents == null || verComponents.Length == 0 || verComponents.Length < 5 || string.IsNullOrEmpty(verComponents[verComponents.Length - 1]))
                {
                    DebugWriter.WriteLine("esync", "Content Sync Process will be that of pre-v8.6W");
                    RunContentSyncV85(envelope, hasJallavikScope, remoteSiteConfigData, siteConfigData, ref enableLoadBalanceWatchersExecuted, ref pauseContinueIndexingExecuted, executePreSyncLoadBalancerActions);
                    return;
                }
                
                int buildNum = 0;

                if (!int.TryParse(verComponents[verComponents.Length - 1], out buildNum))
                {
                    DebugWriter.WriteLine("esync", "Content Sync Process will be that of pre-v8.6W");
                    RunContentSyncV85(envelope, hasJallavikScope, remoteSiteConfigData, siteConfigData, ref enableLoadBalanceWatchersExecuted, ref pauseContinueIndexingExecuted, executePreSyncLoadBalancerActions);
                    return;
                }
                
                if (buildNum < 500)
                {
                    DebugWriter.WriteLine("esync", "Content Sync Process will be that of pre-v8.6W");
                    RunContentSyncV85(envelope, hasJallavikScope, remoteSiteConfigData, siteConfigData, ref enableLoadBalanceWatchersExecuted, ref pauseContinueIndexingExecuted, executePreSyncLoadBalancerActions);
                    return;
                }
            }

            // The v8.6 route is for major above 8, or 8 with minor 6 or above. Versions below
            // these fall through to the pre-v8.6 call at the end of the method.
            if (major > 8 || (major == 8 && minor >= 6))
            {
                DebugWriter.WriteLine("esync", "Content Sync Process will be that of v8.6");
                #region START of v8.6 processing

                // 1. run sync to database of master content, get master's contentDetail
                List<long> alreadySyncedContentIds = new List<long>();
                // contentDetails gathers every item, master or dependency, that the single
                // database sync below will process. alreadySyncedContentIds records master ids and
                // is passed to the recursive content block step.
                List<ContentDetailForDBSync> contentDetails = new List<ContentDetailForDBSync>();

                // create the master contents list for dependency run for all dependencies
                List<ContentDependencyLink> masterDependencyLinks = new List<ContentDependencyLink>();

                // Each criterion adds its master content and its dependencies to the shared lists.
                // Nothing is synced inside the loop; the loop only builds lists for the unified
                // database sync.
                for (int i = 0; i < envelope.CriteriaList.Count; i++)
                {
                    SimulateMasterDBSync(envelope.CriteriaList[i], alreadySyncedContentIds, contentDetails);

                    ContentDetail masterContentDetail = ContentDetailExtractor.GetContentDetailForSyncParams(envelope.CriteriaList[i],
                        envelope.SyncProfile, SiteDBCommonData.GetInstance());

                    // A missing master detail returns from the whole method. Criteria already
                    // handled in this loop are not database-synced either, because
                    // PerformUnifiedDBSync has not run yet.
                    if (masterContentDetail == null)
                    {
                        DebugWriter.WriteLine("contentdp", "Cannot proceed with dependency sync as masterContentDetail is NULL.");
                        return;
                    }

                    List<ContentDependencyLink> currentDependencyLinks = ExtractDependenciesAndSimulateRecursiveSync(envelope.CriteriaList[i], envelope.SyncProfile, hasJallavikScope, remoteSiteConfigData,
                        siteConfigData, masterDependencyLinks, alreadySyncedContentIds, masterContentDetail, contentDetails);

                    // Only the current item's dependency links go to the asset and library steps.
                    // masterDependencyLinks, the list gathered across all items, is kept for the
                    // file sync.
                    SimulateDBSyncForAssetDependencies(envelope.SyncProfile, currentDependencyLinks, contentDetails);
                    SimulateDBSyncForLibraryDependencies(envelope.SyncProfile, currentDependencyLinks, contentDetails);
                }

                // execute the actual DBSync handler, this will execute sync for ALL contents
                PerformUnifiedDBSync(envelope.SyncProfile, hasJallavikScope, remoteSiteConfigData, siteConfigData, contentDetails);

                // The folder types are taken from the gathered links after the database sync. Each
                // special folder type appears once, and the old list is replaced, so the
                // load-balancer steps see only this run's folders.
                _folderTypesSynced =
                    masterDependencyLinks.Where(p => p.SpecialFolderType.HasValue).Select(p => p.SpecialFolderType.Value).Distinct().ToList();

                // The pre-sync load-balancer step runs after the database sync and before file
                // sync, so it reads the folder list built just above.
                if(executePreSyncLoadBalancerActions)
                    ExecutePreSyncLoadBalancerActions(envelope.SyncProfile, ref enableLoadBalanceWatchersExecuted, ref pauseContinueIndexingExecuted);

                // 3. dependenece sync for user contents and for all items + their relationships in ek_relationship table, use masterDependencyLinks list
                RunFileSyncForAllDependencies(
                    envelope.SyncProfile, remoteSiteConfigData, siteConfigData, masterDependencyLinks);

                #endregion

                return;
            }


            // old behavior, v8.5 and below
            DebugWriter.WriteLine("esync", "Content Sync Process will be that of pre-v8.6W");
            RunContentSyncV85(envelope, hasJallavikScope, remoteSiteConfigData, siteConfigData, ref enableLoadBalanceWatchersExecuted, ref pauseContinueIndexingExecuted, executePreSyncLoadBalancerActions);
        }

        /// <summary>
        /// The pre-v8.6 route syncs only the selected items in the database, with no dependency
        /// lookup. Asset items cause the three asset folder types to be synced, and non-asset items
        /// cause the two upload folder types to be synced.
        /// </summary>
        private void RunContentSyncV85(ContentSyncEnvelope envelope,
                                       bool? hasJallavikScope,
                                       SiteConfigurationData remoteSiteConfigData,
                                       SiteConfigurationData siteConfigData,
                                       ref bool enableLoadBalanceWatchersExecuted,
                                       ref bool pauseContinueIndexingExecuted,
                                       bool executePreSyncLoadBalancerActions)
        {

            //Step 1: Database sync
            List<ContentDetailForDBSync> contentDetails = envelope.CriteriaList.Select(
                p => { return new ContentDetailForDBSync { ContentId = p.ContentId, ContentLanguage = p.ContentLanguage }; }).ToList();


            PerformUnifiedDBSync(envelope.SyncProfile, hasJallavikScope, remoteSiteConfigData, siteConfigData, contentDetails);

            //Step 2:Sync folder if any content is an asset
            if (envelope.CriteriaList.Exists(p => p.IsAsset))
            {
                // Folder types are recorded here, before the pre-sync load-balancer step, because
                // that step builds its commands from _folderTypesSynced. RunContentFileSyncV85
                // adds the same types again after the file sync.
                _folderTypesSynced.Add(FolderToSync.Assets);
                _folderTypesSynced.Add(FolderToSync.PrivateAssets);
                _folderTypesSynced.Add(FolderToSync.AssetLibrary);
            }

            if (envelope.CriteriaList.Exists(p => !p.IsAsset))
            {
                _folderTypesSynced.Add(FolderToSync.UploadedImages);
                _folderTypesSynced.Add(FolderToSync.UploadedFiles);
            }

            if (executePreSyncLoadBalancerActions)
                ExecutePreSyncLoadBalancerActions(envelope.SyncProfile, ref enableLoadBalanceWatchersExecuted, ref pauseContinueIndexingExecuted);

            RunContentFileSyncV85(envelope, remoteSiteConfigData, siteConfigData);
        }

        private void RunContentFileSyncV85(ContentSyncEnvelope envelope,
                                           SiteConfigurationData remoteSiteConfigData,
                                           SiteConfigurationData siteConfigData)
        {

            // When the file sync provider is disabled, no files are synced and no folder types are
            // recorded here.
            if (false == SyncEnumeration.DisableFileSyncProvider)
            {
                try
                {
                    // In skip mode the shared profile is put into preview mode for the clone
                    // below. The finally block turns preview mode off again, even if a file sync
                    // throws.
                    if (SyncEnumeration.SkipFileSyncChanges)
                    {
                        envelope.SyncProfile.PreviewMode = true;
                    }

                    // The clone is taken after PreviewMode is set, so the file sync profile
                    // carries preview mode. Later changes to envelope.SyncProfile are not seen
                    // by this clone.
                    SyncProfileActions profile = envelope.SyncProfile.Clone(
                        envelope.SyncProfile.RequestState) as SyncProfileActions;

                    if (envelope.CriteriaList.Exists(p => p.IsAsset))
                    {
                        List<ContentSyncCriteria> currentList = envelope.CriteriaList.Where(p => p.IsAsset).ToList();

                        // The four base paths are saved first, so each loop pass builds base plus
                        // folder instead of stacking folders. For example, base B with folders
                        // "/a" then "/b" gives B/a, then B/b, not B/a/b.
                        string assetsPath = siteConfigData.AssetsPath;
                        string remoteAssetsPath = remoteSiteConfigData.AssetsPath;
                        string privateAssetsPath = siteConfigData.PrivateAssetsPath;
                        string remotePrivateAssetsPath = remoteSiteConfigData.PrivateAssetsPath;

                        // The config objects are changed in place and not restored, so after the
                        // loop their asset paths hold the last asset item's folder. The
                        // AssetLibrary sync below and any later user of these objects see those
                        // changed paths.
                        for (int i = 0; i < currentList.Count; i++)
                        {
                            siteConfigData.AssetsPath = assetsPath + currentList[i].FolderPath;
                            remoteSiteConfigData.AssetsPath = remoteAssetsPath + currentList[i].FolderPath;

                            WebSiteFolderSyncHelper.SyncFiles(siteConfigData, remoteSiteConfigData,
                                                              profile, FolderToSync.Assets, null);

                            siteConfigData.PrivateAssetsPath = privateAssetsPath + currentList[i].FolderPath;
                            remoteSiteConfigData.PrivateAssetsPath = remotePrivateAssetsPath + currentList[i].FolderPath;

                            WebSiteFolderSyncHelper.SyncFiles(siteConfigData, remoteSiteConfigData,
                                                              profile, FolderToSync.PrivateAssets, null);
                        }

                        // Recursive is switched on only after the per-folder asset syncs, so those
                        // run with the clone's original setting. The asset library sync and, when
                        // assets were present, the later upload folder syncs run recursively.
                        profile.Recursive = true;
                        WebSiteFolderSyncHelper.SyncFiles(siteConfigData, remoteSiteConfigData,
                                                              profile, FolderToSync.AssetLibrary, null);

                        _folderTypesSynced.Add(FolderToSync.Assets);
                        _folderTypesSynced.Add(FolderToSync.PrivateAssets);
                        _folderTypesSynced.Add(FolderToSync.AssetLibrary);
                    }

                    // Non-asset items sync the whole uploaded images and uploaded files folders,
                    // not per-item subfolders.
                    if (envelope.CriteriaList.Exists(p => !p.IsAsset))
                    {

                        WebSiteFolderSyncHelper.SyncFiles(siteConfigData, remoteSiteConfigData,
                                                              profile, FolderToSync.UploadedImages, null);

                        WebSiteFolderSyncHelper.SyncFiles(siteConfigData, remoteSiteConfigData,
                                                              profile, FolderToSync.UploadedFiles, null);

                        _folderTypesSynced.Add(FolderToSync.UploadedImages);
                        _folderTypesSynced.Add(FolderToSync.UploadedFiles);

                    }
                }
                finally
                {
                    // This resets preview mode to false whenever skip mode is on, whatever value
                    // the profile had before this method.
                    if (SyncEnumeration.SkipFileSyncChanges)
                    {
                        envelope.SyncProfile.PreviewMode = false;
                    }
                }
            }
        }

        /// <summary>
        /// Points the profile's URL at the file sync service, syncs the files behind every gathered
        /// dependency link, then retries the files that were skipped. The URL change is made on the
        /// shared profile object and stays after this call.
        /// </summary>
        private static void RunFileSyncForAllDependencies(BasicSyncProfile profile, SiteConfigurationData remoteSiteConfigData,
                    SiteConfigurationData siteConfigData, List<ContentDependencyLink> masterDependencyLinks)
        {
            profile.RemoteUrl = profile.RemoteUrl.Replace("Jallavik.DbSync.Service/DataSyncService.svc", "Jallavik.Sync.SyncServices/FileSyncService2.svc");
            ISyncProfileActions profileActions = new SyncProfileActions(profile);

            DebugWriter.WriteLine("esync", "Executing DependencyFileSyncHelper.SyncDependentFiles()");
            Dictionary<FolderToSync, FileSyncStatusInfoList> statusInfos = DependencyFileSyncHelper.SyncDependentFiles(
                    profileActions, masterDependencyLinks, siteConfigData, remoteSiteConfigData);

            // 4. Execute retry process manager
            if (null != statusInfos && statusInfos.Count > 0)
            {
                DebugWriter.WriteLine("esync", "Executing FileSyncRetryProcessManager.RetrySyncForSkippedFiles()");
                FileSyncRetryProcessManager.RetrySyncForSkippedFiles(
                    profileActions, remoteSiteConfigData, siteConfigData, statusInfos);
            }
            else
            {
                DebugWriter.WriteLine("esync", "No skipped files found.");
            }
        }

        /// <summary>
        /// Uploaded file and uploaded image library dependencies are checked separately. Each kind
        /// that is present adds its filtered links' entries to the shared contentDetails list for
        /// the unified database sync. A kind that is absent only writes a log line.
        /// </summary>
        private static void SimulateDBSyncForLibraryDependencies(BasicSyncProfile profile,
                    List<ContentDependencyLink> dependencyLinks, List<ContentDetailForDBSync> contentDetails)
        {
            // 3.1.1. Uploaded Files Library Item dependencies - ids are in etable "ek_relationship", type="FILE"
            if (ContentDependencyFilter.ContainsUploadedFilesDependency(dependencyLinks))
            {
                DebugWriter.WriteLine("esync", "Executing ContentDBSyncHelper.SimulateDbSyncForLibraryDependencies()");
                ContentDBSyncHelper.SimulateDbSyncForLibraryDependencies(
                ContentDependencyFilter.GetUploadedFilesDependencies(dependencyLinks), contentDetails);
            }
            else
            {
                DebugWriter.WriteLine("esync", "Skipping Uploaded File library item database"
                + " sync as no such dependencies were found.");
            }

            // 3.1.2. Uploaded Images Library Item dependencies - ids are in etable "ek_relationship", type="IMAGE"
            if (ContentDependencyFilter.ContainsUploadedImagesDependency(dependencyLinks))
            {
                DebugWriter.WriteLine("esync", "Executing ContentDBSyncHelper.SimulateDbSyncForLibraryDependencies()");
                ContentDBSyncHelper.SimulateDbSyncForLibraryDependencies(
                ContentDependencyFilter.GetUploadedImagesDependencies(dependencyLinks), contentDetails);
            }
            else
            {
                DebugWriter.WriteLine("esync", "Skipping Uploaded Image library item database"
                + " sync as no such dependencies were found.");
            }
        }

        /// <summary>
        /// The two flags only choose a log message. The helper gets the full dependency list, not a
        /// filtered one, and runs if either assets or private assets are present.
        /// </summary>
        private static void SimulateDBSyncForAssetDependencies(BasicSyncProfile profile,
                    List<ContentDependencyLink> dependencyLinks, List<ContentDetailForDBSync> contentDetails)
        {
            bool hasAssets = ContentDependencyFilter.ContainsAssetsDependency(dependencyLinks);
            bool hasPrivateAssets = ContentDependencyFilter.ContainsPrivateAssetsDependency(dependencyLinks);

            if (hasAssets || hasPrivateAssets)
            {
                if (hasAssets && hasPrivateAssets)
                {
                    DebugWriter.WriteLine("esync", "Will execute DB sync for asset and private asset dependencies.");
                }
                else if (hasAssets)
                {
                    DebugWriter.WriteLine("esync", "Will execute DB sync for asset dependencies.");
                }
                else if (hasPrivateAssets)
                {
                    DebugWriter.WriteLine("esync", "Will execute DB sync for private asset dependencies.");
                }

                DebugWriter.WriteLine("esync", "Executing ContentDBSyncHelper.SimulateAssetDependencyDBCall()");
                ContentDBSyncHelper.SimulateAssetDependencyDBCall(dependencyLinks, contentDetails);
            }
            else
            {
                DebugWriter.WriteLine("esync", "Skipping asset/ private asset database sync as no such dependencies were found.");
            }
        }

        /// <summary>
        /// Finds the dependencies of one master item. Links that are not content blocks are added
        /// to the shared master list for file sync. When configured, content blocks are followed
        /// recursively with a depth counter starting at 0. The full link list is returned, content
        /// blocks included.
        /// </summary>
        private static List<ContentDependencyLink> ExtractDependenciesAndSimulateRecursiveSync(ContentSyncCriteria criteria,
                    BasicSyncProfile profile, bool? hasJallavikScope, SiteConfigurationData remoteSiteConfigData,
                    SiteConfigurationData siteConfigData, List<ContentDependencyLink> masterDependencyLinks,
                    List<long> alreadySyncedContentIds, ContentDetail masterContentDetail, List<ContentDetailForDBSync> contentDetails)
        {
            try
            {
                DebugWriter.WriteLine("esync", "Executing ContentDependencyExtractor.Process()");
                List<ContentDependencyLink> dependencyLinks = ContentDependencyExtractor.Process(
                    masterContentDetail, profile, SiteDBCommonData.GetInstance(), criteria, false);

                DebugWriter.WriteLine("esync", "Executing ContentDependencyFilter.GetNonContentBlockDependencies()");
                List<ContentDependencyLink> nonContentBlockLinks = ContentDependencyFilter.GetNonContentBlockDependencies(dependencyLinks);
                if (nonContentBlockLinks != null && nonContentBlockLinks.Count > 0)
                {
                    masterDependencyLinks.AddRange(nonContentBlockLinks);
                }

                if (CommonConfig.EnableRecursiveDependencySync())
                {
                    // An error in the recursive step is logged and swallowed, so the links found
                    // before it are still returned and the run goes on.
                    try
                    {
                        int depth = 0;
                        DebugWriter.WriteLine("esync", "Executing ContentDBSyncHelper.RecursiveContentBlockDBCallSimulation()");
                        ContentDBSyncHelper.RecursiveContentBlockDBCallSimulation(dependencyLinks, masterDependencyLinks, criteria,
                            profile, alreadySyncedContentIds, ref depth, contentDetails);
                    }
                    catch (Exception ex)
                    {
                        ConsoleWriter.WriteLine(ex, criteria, profile, hasJallavikScope, remoteSiteConfigData, siteConfigData,
                            masterDependencyLinks, alreadySyncedContentIds, masterContentDetail, contentDetails);
                    }
                }
                else
                {
                    DebugWriter.WriteLine("esync", "Skipping recursive Content Block dependency sync as configured.");
                }

                return dependencyLinks;
            }
            catch (Exception ex)
            {
                // If extraction itself fails, the error is logged and the method returns null
                // instead of a list.
                ConsoleWriter.WriteLine(ex, criteria, profile, hasJallavikScope, remoteSiteConfigData, siteConfigData,
                    masterDependencyLinks, alreadySyncedContentIds, masterContentDetail, contentDetails);
            }

            return null;
        }

        /// <summary>
        /// Adds the master item to the database sync list and records its id. The recursive content
        /// block step gets this id list.
        /// </summary>
        private static void SimulateMasterDBSync(ContentSyncCriteria criteria, List<long> alreadySyncedContentIds,
                    List<ContentDetailForDBSync> contentDetails)
        {
            DebugWriter.WriteLine("esync", "Executing ContentDBSyncHelper.AddContentToDbSyncList()");
            ContentDBSyncHelper.AddContentToDbSyncExecutionList(criteria, contentDetails);
            alreadySyncedContentIds.Add(criteria.ContentId);
        }

        /// <summary>
        /// Runs the one real database sync for everything gathered in contentDetails. If that sync
        /// throws, the completed status is still saved in the finally block, and the exception then
        /// propagates.
        /// </summary>
        private static void PerformUnifiedDBSync(BasicSyncProfile profile, bool? hasJallavikScope,
                    SiteConfigurationData remoteSiteConfigData, SiteConfigurationData siteConfigData,
                    List<ContentDetailForDBSync> contentDetails)
        {
            // Starts as an empty list, so the logging loop below runs zero times when there are no
            // results.
            DataSyncStatisticsList statistics = new DataSyncStatisticsList();

            try
            {
                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.StartingContentDatabaseSync, profile.RequestState.StatusInfo, StatusType.Detail);
                DebugWriter.WriteLine("esync", "Executing ContentDBSyncHelper.RunDBSync()");
                statistics = ContentDBSyncHelper.RunActualDatabaseSync(hasJallavikScope, siteConfigData, remoteSiteConfigData, profile, contentDetails);
            }
            finally
            {
                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.CompletedContentDatabaseSync, profile.RequestState.StatusInfo, StatusType.Detail);
            }

            if (statistics != null)
            {
                // Writes one debug line per statistics entry, made from that entry's property
                // values.
                for (int i = 0; i < statistics.Count; i++)
                {
                    DebugWriter.WriteLine("dbsync", string.Format("Unified DB sync statistics are: {0}",
                        StateExtractor.GetPropertyValues(statistics[i], 200, 1)));
                }
            }
        }

        /// <summary>
        /// The start and end markers bracket the refresh. Because the end marker is in finally, it
        /// is written even when RefreshContentSchedules throws.
        /// </summary>
        public void ExecuteContentScheduleRefresh(SyncCommunicationScheduledService service, SyncProfileActions profileActions)
        {
            try
            {
                DebugWriter.WriteLine("demarc", "STARTED=" + ProcessArea.ContentScheduleRefresh.ToString());
                service.RefreshContentSchedules(profileActions);
            }
            finally
            {
                DebugWriter.WriteLine("demarc", "END=" + ProcessArea.ContentScheduleRefresh.ToString());
            }
        }
    }
}
