/*
 * Runs one load-balanced file sync between this host and one remote server, using the server name
 * and parameters given at construction. Synchronize fetches site configuration for both ends
 * through GetLoadBalSiteInformation and stops if either comes back null. It then builds a
 * SyncProfileActions whose local side is this host and whose remote side is the given server, with
 * the direction and row versions adjusted. Next it runs one folder-sync strategy chosen by the
 * sync type, followed by the work area and template passes that the profile enables. Any exit from
 * Synchronize's try block, including early returns and caught errors, sets the completion flag.
 */
#region

using System;
using System.Collections.Generic;
using System.IO;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Framework;
using Jallavik.Sync.Communication.SiteCommunicationServiceReference;
using Jallavik.Sync.SyncServices;
using Jallavik.WindowsServices.Common;

#endregion

namespace Jallavik.Sync.Communication
{
    public class LoadBalancerSyncThreadWorker
    {
        /// <summary>
        /// Holds the remote server name and the load balancer parameters; only Synchronize reads
        /// them.
        /// </summary>
        private readonly LoadBalancedSyncThreadParams _loadBalancedSyncThreadParams;

        /// <summary>
        /// Set only in Synchronize's finally block and never reset. It becomes true once a run
        /// ends, whether that run synced, returned early or failed.
        /// </summary>
        private bool _executionCompleted;

        public LoadBalancerSyncThreadWorker(LoadBalancedSyncThreadParams input)
        {
            _loadBalancedSyncThreadParams = input;
        }

        public bool ExecutionCompleted
        {
            get { return _executionCompleted; }
        }

        /// <summary>
        /// Gathers both configurations, prepares one SyncProfileActions and passes it with both
        /// configurations to each sync helper in turn. The helpers share that object, so settings
        /// made here reach every pass.
        /// </summary>
        public void Synchronize()
        {
            var remoteServer = _loadBalancedSyncThreadParams.Server;
            var loadBalParams = _loadBalancedSyncThreadParams.Parameters;

            DebugWriter.WriteLine("loadbalance", "Entered method.", 1, 28);

            try
            {
                SiteConfigurationData siteConfigData = null;
                SiteConfigurationData remoteSiteConfigData = null;

                DebugWriter.WriteLine("loadbalance", "Executing GetLoadBalSiteInformation() method.", 1, 36);

                // Remote-site profiles look up with RemoteSiteConnString and RemoteSitePath, and
                // other profiles use LocalSiteConnString and SitePath. In both branches,
                // siteConfigData comes from the remote server's service and remoteSiteConfigData
                // from this host's own service.
                if (loadBalParams.Profile.IsRemoteSite)
                {
                    siteConfigData =
                        GetLoadBalSiteInformation(loadBalParams.Profile.RemoteSiteConnString,
                            "http://" + remoteServer + ":8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc",
                            remoteServer, loadBalParams.Profile.RemoteSitePath);

                    remoteSiteConfigData =
                        GetLoadBalSiteInformation(loadBalParams.Profile.RemoteSiteConnString,
                            "http://" + ServiceConfiguration.GetHostName() +
                            ":8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc",
                            ServiceConfiguration.GetHostName(), loadBalParams.Profile.RemoteSitePath);

                    if (remoteSiteConfigData == null || siteConfigData == null)
                    {
                        DebugWriter.WriteLine("loadbalance",
                            "Returning as siteConfigData OR remoteSiteConfigData is NULL.", 1, 46);
                        return;
                    }
                }
                else
                {
                    siteConfigData = GetLoadBalSiteInformation(loadBalParams.Profile.LocalSiteConnString,
                        "http://" + remoteServer + ":8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc",
                        remoteServer, loadBalParams.Profile.SitePath);

                    remoteSiteConfigData = GetLoadBalSiteInformation(loadBalParams.Profile.LocalSiteConnString,
                        "http://" + ServiceConfiguration.GetHostName() +
                        ":8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc",
                        ServiceConfiguration.GetHostName(), loadBalParams.Profile.SitePath);
                }

                // A null from either lookup ends the run without any sync. The finally block still
                // sets the completion flag.
                if (remoteSiteConfigData == null || siteConfigData == null)
                {
                    DebugWriter.WriteLine("loadbalance",
                                          "Returning as siteConfigData OR remoteSiteConfigData is NULL.", 1, 57);
                    return;
                }

                DebugWriter.WriteLine("loadbalance", "Configuring lbSyncProfileActions.", 1, 64);

                // BasicSyncProfile receives this host's configuration first and the remote
                // server's second.
                var lbSyncProfileActions =
                    new SyncProfileActions(new BasicSyncProfile(loadBalParams.Profile, remoteSiteConfigData, siteConfigData));

                lbSyncProfileActions.IsLoadBalancedCall = true;

                lbSyncProfileActions.SiteUrl = "http://" + ServiceConfiguration.GetHostName() + ":8732/Jallavik.Sync.SyncServices/FileSyncService2.svc";

                lbSyncProfileActions.RemoteUrl = "http://" + remoteServer + ":8732/Jallavik.Sync.SyncServices/FileSyncService2.svc";

                lbSyncProfileActions.RemoteServerName = remoteServer;

                lbSyncProfileActions.SourceServerName = ServiceConfiguration.GetHostName();

                // A SourceToDestination request runs as DestinationToSource from this host, and
                // both the current and the original direction are set to it. In both branches
                // MinRemoteRowVersion takes the value of MinRowVersion.
                if (loadBalParams.SyncDirection == SyncDirection.SourceToDestination)
                {
                    lbSyncProfileActions.SyncDirection = SyncDirection.DestinationToSource;
                    lbSyncProfileActions.SyncOriginalDirection = SyncDirection.DestinationToSource;
                    if (!lbSyncProfileActions.IsRemoteSite)
                    {
                        lbSyncProfileActions.MinRemoteRowVersion = lbSyncProfileActions.MinRowVersion;
                    }
                    else
                    {
                        lbSyncProfileActions.MinRemoteRowVersion = lbSyncProfileActions.MinRowVersion;
                    }
                }
                else
                {
                    // Other directions pass through unchanged. The two row versions are made
                    // equal, taking the remote value for remote-site profiles and the local value
                    // otherwise.
                    lbSyncProfileActions.SyncDirection = loadBalParams.SyncDirection;
                    if (lbSyncProfileActions.IsRemoteSite)
                    {
                        lbSyncProfileActions.MinRowVersion = lbSyncProfileActions.MinRemoteRowVersion;
                    }
                    else
                    {
                        lbSyncProfileActions.MinRemoteRowVersion = lbSyncProfileActions.MinRowVersion;
                    }
                }

                // The local connection comes from this host's configuration and the remote one
                // from the server's. IsRemoteSite is read above before it is forced to false here.
                // Moving that assignment earlier would change which row version wins.
                lbSyncProfileActions.LocalSiteConnString = remoteSiteConfigData.ConnectionInfo;

                lbSyncProfileActions.RemoteSiteConnString = siteConfigData.ConnectionInfo;

                lbSyncProfileActions.IsRemoteSite = false;

                lbSyncProfileActions.SetSyncAllFolders(loadBalParams.Profile);

                lbSyncProfileActions.OriginalSitePath = loadBalParams.Profile.OriginalSitePath;
                
                DebugWriter.WriteLine("loadbalance", string.Format("The sync type is: {0}", loadBalParams.SyncType), 1, 111);

                // FromTheScratch and CommonAssetsIncremental run the full recursive sync.
                // ShowSyncOptions runs the sync without a recursive folder list.
                // HtmlFilesIncremental syncs the listed files one folder at a time, and any other
                // type syncs each target folder.
                if (loadBalParams.SyncType == SyncType.FromTheScratch || loadBalParams.SyncType == SyncType.CommonAssetsIncremental)
                {
                    SyncAllFolders(siteConfigData, remoteSiteConfigData, lbSyncProfileActions);
                }
                else if(loadBalParams.SyncType == SyncType.ShowSyncOptions)
                {
                    SyncAllFoldersForMultisite(siteConfigData, remoteSiteConfigData, lbSyncProfileActions);
                }
                else if(loadBalParams.SyncType == SyncType.HtmlFilesIncremental)
                {
                    SyncSpecificTemplateFiles(loadBalParams, siteConfigData, remoteSiteConfigData, lbSyncProfileActions);
                }
                else
                {
                    SyncAllFoldersAlternate(loadBalParams, siteConfigData, remoteSiteConfigData, lbSyncProfileActions);
                }

                // The work area and template passes run after whichever strategy was chosen, each
                // only when its profile flag is set. An exception from the strategy skips both.
                SyncWorkAreaFiles(loadBalParams, siteConfigData, remoteSiteConfigData, lbSyncProfileActions);

                SyncTemplateFiles(loadBalParams, siteConfigData, remoteSiteConfigData, lbSyncProfileActions);

            }
            catch (Exception ex)
            {
                // Errors are written to the console and not rethrown, so the caller sees only the
                // completion flag, set in the finally block.
                ConsoleWriter.WriteLine(ex);
            }
            finally
            {
                _executionCompleted = true;
                DebugWriter.WriteLine("loadbalance", "Completed method execution.", 1, 141);   
            }
        }

        /// <summary>
        /// Runs one ExecuteFileSync per entry in TargetFolderPaths. Each run appends the entry to
        /// the original assets and private assets paths, and the original values are put back in
        /// the shared config objects afterwards. With an empty list, nothing runs.
        /// </summary>
        private static void SyncAllFoldersAlternate(LoadBalancerParameters loadBalParams, SiteConfigurationData remoteSiteConfigData,
            SiteConfigurationData siteConfigData, SyncProfileActions lbSyncProfileActions)
        {
            // The base paths are saved so that each iteration appends to the original value, not
            // to the previous result. For example, "assets\" with entries "a" then "b" gives
            // "assets\a" and then "assets\b", not "assets\ab". There is no separator, so each
            // entry must carry its own.
            var siteAssetsPath = siteConfigData.AssetsPath;
            var remoteAssetsPath = remoteSiteConfigData.AssetsPath;
            var sitePrivateAssetsPath = siteConfigData.PrivateAssetsPath;
            var remotePrivateAssetsPath = remoteSiteConfigData.PrivateAssetsPath;
            for (var i = 0; i < loadBalParams.TargetFolderPaths.Count; i++)
            {
                var path = loadBalParams.TargetFolderPaths[i];
                siteConfigData.AssetsPath = siteAssetsPath + path;
                remoteSiteConfigData.AssetsPath = remoteAssetsPath + path;
                siteConfigData.PrivateAssetsPath = sitePrivateAssetsPath + path;
                remoteSiteConfigData.PrivateAssetsPath = remotePrivateAssetsPath + path;

                // This pass recurses only into Images, Files and Quicklinks, leaving out the
                // Content and Templates that SyncAllFolders includes. The parameter named
                // remoteSiteConfigData holds what Synchronize fetched from the remote server,
                // because Synchronize passes siteConfigData first.
                FileSyncRetryProcessManager.ExecuteFileSync(lbSyncProfileActions, remoteSiteConfigData, siteConfigData,
                    new SyncOperationParams { Filter = lbSyncProfileActions.GetFileSyncFilters(true), 
                        FoldersConfiguredForRecursiveSync = new List<FolderToSync> { FolderToSync.Images, FolderToSync.Files, 
                            FolderToSync.Quicklinks } }, true);
            }
            // Restores the saved paths, because the configuration objects are shared with the work
            // area and template passes that run next.
            siteConfigData.AssetsPath = siteAssetsPath;
            remoteSiteConfigData.AssetsPath = remoteAssetsPath;
            siteConfigData.PrivateAssetsPath = sitePrivateAssetsPath;
            remoteSiteConfigData.PrivateAssetsPath = remotePrivateAssetsPath;
        }

        /// <summary>
        /// Syncs only the files listed in CommonFolderPaths, one folder at a time through the
        /// orchestrator, restricting each run by file name through the scope filter. Skipped
        /// changes are collected after each folder and retried once at the end. Start, end and
        /// error states are logged for the SyncFile folder.
        /// </summary>
        private static void SyncSpecificTemplateFiles(LoadBalancerParameters loadBalParams, SiteConfigurationData remoteSiteConfigData,
            SiteConfigurationData siteConfigData, SyncProfileActions lbSyncProfileActions)
        {
            SyncCommLogger.LogFolderSyncStatus(loadBalParams.Profile, FolderToSync.SyncFile,FileSyncStatus.Started, "", loadBalParams.Profile.SitePath);

            try
            {
                if (lbSyncProfileActions.ScopeFilter == null)
                {
                    lbSyncProfileActions.ScopeFilter = new EkFileSyncScopeFilter();
                }

                // The list is replaced once, before the loop, and only added to after that. File
                // names from earlier folders therefore stay in the filter for later ones: with
                // folder A holding a.html and folder B holding b.html, B's sync filters on both
                // names.
                lbSyncProfileActions.ScopeFilter.FileNameIncludes = new List<string>();

                var tempFolderSyncStatusInfoList = new Dictionary<FolderToSync, FileSyncStatusInfoList>();

                // Groups CommonFolderPaths by folder, each key a folder path and each value the
                // file paths inside it.
                var uniqueFolderLookUp = SynchronizeFileHelper.GetUniqueFolderLookUpForFileList(loadBalParams.CommonFolderPaths);

                var syncResultsList = new List<FileSyncResult>();

                // These are declared outside the loop and passed by ref. If ModifyFolderPaths
                // matches neither site path, a folder keeps the previous folder's values, or null
                // for the first folder.
                string remoteFolderPath = null; string remoteFilePath = null;

                foreach (var uniqueFolder in uniqueFolderLookUp)
                {
                    if (uniqueFolder.Value != null && uniqueFolder.Value.Count != 0)
                    {
                        // Only the first file of each group sets the remote file path. Its
                        // directory becomes the second argument to the orchestrator below.
                        ModifyFolderPaths(lbSyncProfileActions, ref remoteFolderPath, ref remoteFilePath, uniqueFolder.Key, uniqueFolder.Value[0]);

                        for (var i = 0; i < uniqueFolder.Value.Count; i++)
                        {
                            // FileNameIncludes is shared through lbSyncProfileActions, so each add
                            // happens under the filter's own lock object.
                            lock (lbSyncProfileActions.ScopeFilter.FileNameIncludesSyncLock)
                            {
                                lbSyncProfileActions.ScopeFilter.FileNameIncludes.Add(Path.GetFileName(uniqueFolder.Value[i]));
                            }
                        }

                        DebugWriter.WriteLine("filesync", string.Format("---------- Going to Sync Template Folder {0} ----------", remoteFolderPath), 1, 206);
                        syncResultsList.Add(FileSyncOrchestrationManager.CreateOrchestrator().Synchronize(remoteFolderPath, Path.GetDirectoryName(remoteFilePath), lbSyncProfileActions,
                            FolderToSync.SyncFile, null));
                        DebugWriter.WriteLine("filesync", string.Format("---------- Completed Syncing Template Folder {0} ----------", remoteFolderPath), 1, 208);
                        // The whole accumulated results list is passed after every folder, so
                        // earlier folders' results are included again each time.
                        FileSyncRetryProcessManager.CollectSkippedSyncChanges(FolderToSync.SyncFile, tempFolderSyncStatusInfoList, lbSyncProfileActions, syncResultsList);
                    }
                }

                // Skipped changes from all folders are retried in one call after the loop.
                FileSyncRetryProcessManager.RetrySyncForSkippedFiles(lbSyncProfileActions, remoteSiteConfigData, siteConfigData, tempFolderSyncStatusInfoList);

                SyncCommLogger.LogFolderSyncStatus(loadBalParams.Profile, FolderToSync.SyncFile, FileSyncStatus.Ended, "",
                    loadBalParams.Profile.SitePath);
            }
            catch (Exception ex)
            {
                // Logs the error state with the message, then rethrows to Synchronize. Its catch
                // block then skips the work area and template passes.
                SyncCommLogger.LogFolderSyncStatus(loadBalParams.Profile, FolderToSync.SyncFile,
                    FileSyncStatus.Errored, ex.Message, loadBalParams.Profile.SitePath);
                throw;
            }
        }

        private static void ModifyFolderPaths(SyncProfileActions lbSyncProfileActions, ref string remoteFolderPath,
                                              ref string remoteFilePath, string key, string value)
        {
            if (key.ToLower().IndexOf(lbSyncProfileActions.SitePath.ToLower()) > -1)
            {
                remoteFolderPath = key.ToLower().Replace(lbSyncProfileActions.SitePath.ToLower(),
                    lbSyncProfileActions.RemoteSitePath);
            }
            else if (key.ToLower().IndexOf(lbSyncProfileActions.OriginalSitePath.ToLower()) > -1)
            {
                remoteFolderPath = key.ToLower().Replace(lbSyncProfileActions.OriginalSitePath.ToLower(),
                    lbSyncProfileActions.RemoteSitePath);
            }

            if (value.ToLower().IndexOf(lbSyncProfileActions.SitePath.ToLower()) > -1)
            {
                remoteFilePath = value.ToLower().Replace(lbSyncProfileActions.SitePath.ToLower(),
                    lbSyncProfileActions.RemoteSitePath);
            }
            else if (value.ToLower().IndexOf(lbSyncProfileActions.OriginalSitePath.ToLower()) > -1)
            {
                remoteFilePath = value.ToLower().Replace(lbSyncProfileActions.OriginalSitePath.ToLower(),
                    lbSyncProfileActions.RemoteSitePath);
            }
        }

        /// <summary>
        /// Same call as SyncAllFolders but without FoldersConfiguredForRecursiveSync, so only the
        /// filters from GetFileSyncFilters shape the run.
        /// </summary>
        private static void SyncAllFoldersForMultisite(SiteConfigurationData remoteSiteConfigData, SiteConfigurationData siteConfigData, SyncProfileActions lbSyncProfileActions)
        {
            FileSyncRetryProcessManager.ExecuteFileSync(lbSyncProfileActions, remoteSiteConfigData, siteConfigData, new SyncOperationParams
            {
                Filter = lbSyncProfileActions.GetFileSyncFilters(true)
            }, true);
        }

        /// <summary>
        /// Full pass that recurses into Content, Images, Files, Templates and Quicklinks, filtered
        /// by the profile's file sync filters.
        /// </summary>
        private static void SyncAllFolders(SiteConfigurationData remoteSiteConfigData,
                                             SiteConfigurationData siteConfigData, SyncProfileActions lbSyncProfileActions)
        {
            FileSyncRetryProcessManager.ExecuteFileSync(lbSyncProfileActions, remoteSiteConfigData, siteConfigData, new SyncOperationParams
            {
                Filter = lbSyncProfileActions.GetFileSyncFilters(true),
                FoldersConfiguredForRecursiveSync = new List<FolderToSync> { FolderToSync.Content, FolderToSync.Images, FolderToSync.Files, FolderToSync.Templates, FolderToSync.Quicklinks }
            }, true);
        }

        /// <summary>
        /// Runs only when the profile's SyncTemplates flag is set, with the ExceptTemplates filter
        /// and SyncFile as the single recursive folder.
        /// </summary>
        private static void SyncTemplateFiles(LoadBalancerParameters loadBalParams, SiteConfigurationData remoteSiteConfigData,
            SiteConfigurationData siteConfigData, SyncProfileActions lbSyncProfileActions)
        {
            if (loadBalParams.Profile.SyncTemplates)
            {
                FileSyncRetryProcessManager.ExecuteFileSync(lbSyncProfileActions, remoteSiteConfigData,
                    siteConfigData, new SyncOperationParams
                    {
                        Filter = new List<FileSyncFilter> { FileSyncFilter.ExceptTemplates },
                        FoldersConfiguredForRecursiveSync = new List<FolderToSync> { FolderToSync.SyncFile }
                    }, true);
            }
        }

        /// <summary>
        /// Runs only when SyncWorkArea is set, with the ExceptWorkArea filter and Workarea as the
        /// single recursive folder.
        /// </summary>
        private static void SyncWorkAreaFiles(LoadBalancerParameters loadBalParams, SiteConfigurationData remoteSiteConfigData,
            SiteConfigurationData siteConfigData, SyncProfileActions lbSyncProfileActions)
        {
            if (loadBalParams.Profile.SyncWorkArea)
            {
                FileSyncRetryProcessManager.ExecuteFileSync(lbSyncProfileActions, remoteSiteConfigData,
                    siteConfigData, new SyncOperationParams
                    {
                        Filter = new List<FileSyncFilter> { FileSyncFilter.ExceptWorkArea },
                        FoldersConfiguredForRecursiveSync = new List<FolderToSync> { FolderToSync.Workarea }
                    }, true);
            }
        }

        /// <summary>
        /// Asks a site communication service for a site's configuration, passing this host's name,
        /// the connection string received as siteName, and the site path. A call to the local
        /// server goes to an in-process SiteCommunicationService, and any other call goes over a
        /// non-streamed channel to serviceUrl. Callers treat a null result as a reason to stop.
        /// </summary>
        private SiteConfigurationData GetLoadBalSiteInformation(string siteName, string serviceUrl, string siteAddress, string sitePath)
        {
            SiteConfigurationData syncProfile = null;

            var uri = new Uri(serviceUrl);

            if(EnvironmentHelper.IsLocalServerCall(serviceUrl))
            {
                var communicationService = new SiteCommunicationService();
                syncProfile = communicationService.GetLoadBalSiteInformationSecured(ServiceConfiguration.GetHostName(), siteName, sitePath);
            }
            else
            {
                // The channel manager is closed in the finally block even if the remote call
                // throws. The exception then reaches Synchronize's catch block.
                var communicationChannelManager = new ChannelManager<ISiteCommunicationChannel>();
                try
                {
                    var communicationChannel = communicationChannelManager.GetNonStreamedChannel(serviceUrl);
                    JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                    syncProfile = communicationChannel.GetLoadBalSiteInformationSecured(ServiceConfiguration.GetHostName(), siteName, sitePath);
                }
                finally
                {
                    communicationChannelManager.Close();
                }
            }

            // A null result is returned without decrypting. A non-null one is decrypted with this
            // host's name before the caller reads it.
            if (syncProfile != null)
            {
                syncProfile.Decrypt(ServiceConfiguration.GetHostName());
            }

            return syncProfile;
        }
    }
}
