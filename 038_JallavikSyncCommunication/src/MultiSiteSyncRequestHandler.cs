/*
 * Runs one multi-site eSync request from the local side and records each stage as a status entry
 * on the profile. InitializeESyncRun first refuses the run if another eSync is in progress or a
 * strategy vetoes it. SynchronizeMultiSite then fetches local and remote site configuration,
 * requires their versions to match, and copies that configuration into the profile. It then
 * optionally runs the DB sync, optionally turns off load balancing toward the remote site, runs
 * the file sync and the post-sync load-balancer sync, and stores the result. The shared
 * MultiSiteSyncParameters object is changed in place throughout, including rewrites of SiteUrl and
 * RemoteUrl between service endpoints. Once the run has started, failures go through HandleError
 * and are rethrown, and Cleanup runs in every case.
 */
namespace Jallavik.Sync.Communication
{
    using Jallavik.Cms.Extensibility;
    using Jallavik.DbSync.Core;
    using Jallavik.DbSync.Core.Enum;
    using Jallavik.FileSync.Common;
    using Jallavik.FileSync.Framework;
    using Jallavik.Sync.Entities;
    using Jallavik.Sync.Framework;
    using Jallavik.WindowsServices.Common;
    using System;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// Handler for a single multi-site sync request, to process files/docs using File Sync and necessary data using DB sync.
    /// </summary>
    internal class MultiSiteSyncRequestHandler
    {
        #region Methods

        /// <summary>
        /// Initializes the sync request.
        /// </summary>
        /// <param name="multiSiteSyncProfile">Sync profile parameters.</param>
        /// <returns>Indicates if the syncing should further proceed or not.</returns>
        private bool InitializeESyncRun(MultiSiteSyncParameters multiSiteSyncProfile)
        {
            // The start status is saved before the concurrency check, so a rejected request still
            // leaves an ESyncStarted entry, which HandleAbnormalTermination then follows with
            // ESyncCanceled.
            SyncStatusInfoList.SaveSyncInformation(multiSiteSyncProfile, (int)SyncStatusCode.ESyncStarted, multiSiteSyncProfile.RequestState.StatusInfo, CommandStatus.InProgress, string.Empty, string.Empty);
            DebugWriter.WriteLine("demarc", "STARTED=" + ProcessArea.ESync, TraceLevel.Info);

            try
            {
                // A concurrent ESync-type run ends this request at once; returning false makes
                // SynchronizeMultiSite exit before MarkESyncProcessStart, so its error handling
                // and Cleanup never run.
                if (CoreSyncHelper.SyncAlreadyInProgress(multiSiteSyncProfile, ESyncType.ESync))
                {
                    this.HandleAbnormalTermination(multiSiteSyncProfile, "The esync request has been cancelled as another esync is already in progress. Please try again later.");
                    return false;
                }

                List<SyncCommandEventArgs> cancellationArgList = new List<SyncCommandEventArgs>();
                // Strategies answer by adding entries to this list; any entry whose
                // SyncCancellationArgs.Cancel is true vetoes the run.
                MultiSiteESyncStrategyRouter.OnAfterESyncRunStartFromLocal(multiSiteSyncProfile, cancellationArgList);
                if (cancellationArgList != null)
                {
                    // Only the first cancelling entry is used, and the full name of the strategy
                    // type that asked for cancellation goes into the stored message.
                    var commandEventArgsCancelled = cancellationArgList.Where(p => p.SyncCancellationArgs != null && p.SyncCancellationArgs.Cancel).FirstOrDefault();
                    if (commandEventArgsCancelled != null)
                    {
                        this.HandleAbnormalTermination(multiSiteSyncProfile, string.Format("The esync request has been cancelled as the eSync Strategy '{0}' requested the same. Please try again later.", commandEventArgsCancelled.StrategyTypeRequestingCancellation.FullName));
                        return false;
                    }
                }

                // Because of the finally block, the END marker is written on both false returns,
                // on this true return and if an exception escapes.
                return true;
            }
            finally
            {
                DebugWriter.WriteLine("demarc", "END=" + ProcessArea.ESync, TraceLevel.Info);
            }
        }

        /// <summary>
        /// Handles the situation when the sync does not proceed further either due to another process is running or an eSync Strategy requested to cancel the sync request.
        /// </summary>
        /// <param name="multiSiteSyncProfile">Multisite sync profile.</param>
        /// <param name="message">The message indicating the reason for stop further syncing.</param>
        private void HandleAbnormalTermination(MultiSiteSyncParameters multiSiteSyncProfile, string message)
        {
            // Stores the reason as the last run result, then saves ESyncCanceled with
            // CommandStatus.Error, then runs the basic completion. This replaces the full Cleanup,
            // which is skipped on this path.
            LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(multiSiteSyncProfile.SyncID, multiSiteSyncProfile.LocalSiteConnString, message, false, true, true, multiSiteSyncProfile.SitePath, multiSiteSyncProfile);
            SyncStatusInfoList.SaveSyncInformation(multiSiteSyncProfile, (int)SyncStatusCode.ESyncCanceled, multiSiteSyncProfile.RequestState.StatusInfo, CommandStatus.Error, string.Empty, message);
            CoreSyncHelper.HandleBasicESyncCompletion(multiSiteSyncProfile);
        }

        /// <summary>
        /// Initializes and processes multi-site sync request as needed.
        /// </summary>
        /// <param name="multiSiteSyncProfile">Sync profile parameters.</param>
        /// <param name="service">Reference to execute command on remote site call.</param>
        public void SynchronizeMultiSite(MultiSiteSyncParameters multiSiteSyncProfile, SyncCommunicationScheduledService service)
        {
            DebugWriter.MarkMethodEntry(WriterCategories.esync, TraceLevel.Info);
            // A refused request has already been recorded and completed by
            // HandleAbnormalTermination, so nothing else is done here.
            if (!this.InitializeESyncRun(multiSiteSyncProfile))
            {
                return;
            }

            CoreSyncHelper.MarkESyncProcessStart(ESyncType.ESync, multiSiteSyncProfile);
            // These locals are declared outside the try block so the catch and finally can read
            // them. isInitialSync stays false until detection, so a failure before that is
            // reported to HandleError as a non-initial sync.
            bool isInitialSync = false;
            // Nullable only because ConfigureFileSyncActions assigns it through an out parameter;
            // its Value is read after that call.
            bool? syncDB = true;
            // Set only after the remote load-balancer command succeeds, and passed to Cleanup as
            // pauseContinueIndexingExecuted so only actions that actually ran are reversed.
            bool syncLBActionExecuted = false;
            bool enableLBActionExecuted = false;

            try
            {
                // Pre-sync CMS strategies fire before any of the profile fields below are
                // overwritten.
                SyncCmsStrategyHandler.FirePreSyncStrategiesInCMS(multiSiteSyncProfile.SyncDirection, multiSiteSyncProfile.WebSitePath, multiSiteSyncProfile.RemoteWebSitePath);

                // The starting direction is captured here and later becomes the direction on the
                // load-balancer profile copy, while that call's own SyncDirection takes the
                // profile's value at that point.
                SyncDirection originalDirection = multiSiteSyncProfile.SyncDirection;
                multiSiteSyncProfile.SourceServerName = ServiceConfiguration.GetHostName();
                multiSiteSyncProfile.IsDestination = false;
                multiSiteSyncProfile.SyncOriginalDirection = multiSiteSyncProfile.SyncDirection;
                multiSiteSyncProfile.SyncStartTime = DateTime.UtcNow;
                multiSiteSyncProfile.SiteUrl = multiSiteSyncProfile.SiteUrl.Replace("localhost", ServiceConfiguration.GetHostName());
                multiSiteSyncProfile.SiteUrl = multiSiteSyncProfile.SiteUrl.Replace("Jallavik.Sync.Communication/SyncCommunicationScheduleService2.svc", "Jallavik.Sync.SyncServices/SiteCommunicationService2.svc");

                SyncStatusInfoList.SaveSyncInformation(multiSiteSyncProfile, (int)SyncStatusCode.Success, multiSiteSyncProfile.RequestState.StatusInfo, CommandStatus.InProgress, string.Empty, string.Empty);

                multiSiteSyncProfile.Recursive = true;

                SiteConfigurationData localSiteInfo = null;
                SiteConfigurationData remoteSiteInfo = null;

                // Holds the rewritten URL, which is later passed to StoreServerInfo.
                string originalSiteUrl = multiSiteSyncProfile.SiteUrl;
                localSiteInfo = service.GetSiteConfigurationData(multiSiteSyncProfile.SiteUrl, multiSiteSyncProfile.LocalSiteConnString, ServiceConfiguration.GetHostName(), multiSiteSyncProfile.SitePath, multiSiteSyncProfile.IsLoadBalancedCall);
                remoteSiteInfo = service.GetSiteConfigurationData(multiSiteSyncProfile.RemoteUrl, multiSiteSyncProfile.RemoteSiteConnString, multiSiteSyncProfile.RemoteServerName, multiSiteSyncProfile.RemoteSitePath, multiSiteSyncProfile.IsLoadBalancedCall);
                // The version check ignores case, so "X.Y" and "x.y" match. A mismatch throws into
                // the outer catch before any site configuration is copied into the profile.
                if (localSiteInfo.Version.ToLower() != remoteSiteInfo.Version.ToLower())
                {
                    throw new SyncedSiteVersionMismatchException("Version mismatch between local and remote sites, local version is " + localSiteInfo.Version + " and remote version is " + remoteSiteInfo.Version);
                }

                try
                {
                    // Sets which file actions run and whether a DB sync is wanted. The returned
                    // syncDB decides the RemoteUrl rewrite further down.
                    multiSiteSyncProfile.ConfigureFileSyncActions(out syncDB);
                    if (localSiteInfo != null)
                    {
                        // Local configuration is copied into the profile before remote
                        // configuration. The remote copy passes false as an extra argument.
                        localSiteInfo.CopyTo(multiSiteSyncProfile);
                    }
                    else
                    {
                        throw new LocalSiteConfigDataNullException("Local site not found with given site information");
                    }

                    // Replaces the caller's connection string with the one returned by the
                    // configuration service, so every later DB call uses the service's value.
                    multiSiteSyncProfile.LocalSiteConnString = localSiteInfo.ConnectionInfo;
                    if (remoteSiteInfo != null)
                    {
                        remoteSiteInfo.CopyTo(multiSiteSyncProfile, false);
                    }
                    else
                    {
                        throw new RemoteSiteConfigDataNullException("Remote site not found with given site information");
                    }

                    multiSiteSyncProfile.RemoteSiteConnString = remoteSiteInfo.ConnectionInfo;
                }
                catch (Exception x)
                {
                    ConsoleWriter.WriteLine(x, multiSiteSyncProfile);
                    // Records the failure with status code Success and CommandStatus.Error, then
                    // rethrows. The outer catch then also runs HandleError, so the profile gets a
                    // second, ESyncCanceled entry.
                    SyncStatusInfoList.SaveSyncInformation(
                                        multiSiteSyncProfile,
                                        (int)SyncStatusCode.Success,
                                        multiSiteSyncProfile.RequestState.StatusInfo,
                                        CommandStatus.Error,
                                        string.Empty,
                                        x.Message);
                    throw;
                }

                LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(multiSiteSyncProfile.SyncID, multiSiteSyncProfile.LocalSiteConnString, multiSiteSyncProfile.SitePath, multiSiteSyncProfile);
                if (!syncDB.Value)
                {
                    // When no DB sync is configured, the remote address is pointed at the data
                    // sync service endpoint instead of the site communication service.
                    multiSiteSyncProfile.RemoteUrl = multiSiteSyncProfile.RemoteUrl.Replace("Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", "Jallavik.DbSync.Service/DataSyncService.svc");
                }

                multiSiteSyncProfile.RequestState.ServerInfo.Load(multiSiteSyncProfile.SitePath, multiSiteSyncProfile.LocalSiteConnString, multiSiteSyncProfile.RemoteSiteConnString, new List<SiteConfigurationData> { localSiteInfo, remoteSiteInfo });
                // Detection runs only after ServerInfo has been reloaded with both site
                // configurations, as the existing note requires.
                isInitialSync = InitialSyncDetector.IsInitialSyncForProfileESync(multiSiteSyncProfile); // allowed only after reloading server info

                SyncStatusInfoList.SaveSyncInformation(multiSiteSyncProfile, (int)SyncStatusCode.ESyncInitialized, multiSiteSyncProfile.RequestState.StatusInfo, CommandStatus.InProgress, string.Empty, string.Empty);
                // The DB phase is entered only when SyncDatabase is set. Server info is stored and
                // spread to all sites before the DB_Start status is saved.
                if (multiSiteSyncProfile.SyncDatabase)
                {
                    ServerInfoHelper.StoreServerInfo(multiSiteSyncProfile, originalSiteUrl);
                    ServerInfoHelper.UpdateAllSitesServerInfo(multiSiteSyncProfile, isInitialSync);
                    SyncStatusInfoList.SaveSyncInformation(multiSiteSyncProfile, (int)SyncStatusCode.ESyncDBStart, multiSiteSyncProfile.RequestState.StatusInfo, CommandStatus.DB_Start, string.Empty, string.Empty);
                    try
                    {
                        if (localSiteInfo.Version.ToLower() != remoteSiteInfo.Version.ToLower())
                        {
                            throw new SyncedSiteVersionMismatchException("Version mismatch between local and remote sites, local version is " + localSiteInfo.Version + " and remote version is " + remoteSiteInfo.Version);
                        }

                        long profileId = 0;
                        // A SyncID that is not numeric leaves profileId at 0 instead of failing.
                        long.TryParse(multiSiteSyncProfile.SyncID, out profileId);
                        // The folder list holds a single entry: the multi-site id as text.
                        OptionalDataSyncRequestParams folderTypeSyncParams = new OptionalDataSyncRequestParams()
                        {
                            FolderIds = new List<string> { multiSiteSyncProfile.MultiSiteId.ToString() },
                            ForceInitialSync = false,
                            IsInitialSync = isInitialSync,
                            LocalWebUri = multiSiteSyncProfile.WebSitePath,
                            RemoteWebUri = multiSiteSyncProfile.RemoteWebSitePath,
                            ProfileId = profileId,
                            UserId = multiSiteSyncProfile.UserId,
                            UserTimeZone = multiSiteSyncProfile.UserTimeZone
                        };

                        CreateDataSyncRequestParameters createDataSyncRequestParams = new CreateDataSyncRequestParameters(multiSiteSyncProfile, folderTypeSyncParams);
                        createDataSyncRequestParams.SetSiteProperties(localSiteInfo, remoteSiteInfo);
                        // An initial sync uses the Advanced scope provider, and every other case
                        // uses Simple. For example, IsInitialSync true gives Advanced.
                        createDataSyncRequestParams.DBSyncScopeProvider = folderTypeSyncParams.IsInitialSync != null && folderTypeSyncParams.IsInitialSync.Value ? SyncScopeProvider.Advanced : SyncScopeProvider.Simple;
                        createDataSyncRequestParams.LocalSiteVersion = CmsVersionParser.GetVersion(localSiteInfo);
                        var dbSyncRequest = DBSyncHelper.CreateDataSyncRequest(createDataSyncRequestParams, multiSiteSyncProfile);

                        DBSyncHelper.RunDataSync(dbSyncRequest, multiSiteSyncProfile, "jallavik");
                    }
                    catch (Exception x)
                    {
                        ConsoleWriter.WriteLine(x, multiSiteSyncProfile);
                        // Stores the innermost exception's message as the status text, so the root
                        // cause is shown rather than a wrapper's message.
                        SyncStatusInfoList.SaveSyncInformation(
                                            multiSiteSyncProfile,
                                            (int)SyncStatusCode.ESyncDBError,
                                            multiSiteSyncProfile.RequestState.StatusInfo,
                                            CommandStatus.DB_Error,
                                            string.Empty,
                                            Jallavik.Sync.Framework.ExceptionReader.GetInnerMostError(x).Message);
                        throw;
                    }
                    finally
                    {
                        // Runs after errors as well, so a failed DB phase records DB_Error
                        // followed by DB_Finished.
                        SyncStatusInfoList.SaveSyncInformation(multiSiteSyncProfile, (int)SyncStatusCode.ESyncDBEnd, multiSiteSyncProfile.RequestState.StatusInfo, CommandStatus.DB_Finished, string.Empty, string.Empty);
                    }
                }

                // Restores the schedule-service path so later uses of SiteUrl refer to that
                // endpoint again.
                multiSiteSyncProfile.SiteUrl = multiSiteSyncProfile.SiteUrl.Replace("Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", "Jallavik.Sync.Communication/SyncCommunicationScheduleService2.svc");

                if (multiSiteSyncProfile.AllowFileLoadBalancingOnRemoteServersDuringESync())
                {
                    try
                    {
                        // Load balancing toward the remote server is first switched off on all
                        // servers and then on the remote server itself. Each flag is set only
                        // after its call returns, so a failure in the second call leaves just
                        // enableLBActionExecuted set for Cleanup.
                        LoadBalancerController.EnableOrDisableLBOnAllServersLBToRemoteServer(multiSiteSyncProfile.GetSyncProfileActionsCopy(), false);
                        enableLBActionExecuted = true;
                        LoadBalancerController.SendCommand(multiSiteSyncProfile.RemoteUrl, multiSiteSyncProfile.RemoteServerName, false, multiSiteSyncProfile.GetLoadBalancingProfile());
                        syncLBActionExecuted = true;
                        multiSiteSyncProfile.RemoteUrl = multiSiteSyncProfile.RemoteUrl.Replace("Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", "Jallavik.DbSync.Service/DataSyncService.svc");
                    }
                    catch (Exception x)
                    {
                        ConsoleWriter.WriteLine(x, multiSiteSyncProfile);
                        SyncStatusInfoList.SaveSyncInformation(
                                            multiSiteSyncProfile,
                                            (int)SyncStatusCode.Success,
                                            multiSiteSyncProfile.RequestState.StatusInfo,
                                            CommandStatus.Error,
                                            string.Empty,
                                            x.Message);
                        throw;
                    }
                }

                // File sync is limited to FileSyncFilter.File and works on a copy of the profile
                // actions. The remote site information is passed before the local one.
                FileSyncRetryProcessManager.ExecuteFileSync(multiSiteSyncProfile.GetSyncProfileActionsCopy(), remoteSiteInfo, localSiteInfo, new SyncOperationParams { Filter = new List<FileSyncFilter> { FileSyncFilter.File } }, false);

                ExecutePostSyncLoadBalancerActions(multiSiteSyncProfile, isInitialSync, originalDirection);

                // A successful run records an empty message together with the detected
                // initial-sync flag.
                LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(multiSiteSyncProfile.SyncID, multiSiteSyncProfile.LocalSiteConnString, string.Empty, isInitialSync, true, true, multiSiteSyncProfile.SitePath, multiSiteSyncProfile);
            }
            catch (Exception x)
            {
                // The strategy error hook runs before the failure is stored. The exception is then
                // rethrown to the caller after HandleError.
                MultiSiteESyncStrategyRouter.OnAfterESyncRunErrorFromLocal(x, multiSiteSyncProfile);
                this.HandleError(multiSiteSyncProfile, isInitialSync, x);
                throw;
            }
            finally
            {
                // The completion hook and Cleanup run on both success and failure, using the flags
                // to show which load-balancer steps took place.
                MultiSiteESyncStrategyRouter.OnAfterESyncRunCompleteFromLocal(multiSiteSyncProfile);
                this.Cleanup(multiSiteSyncProfile.GetSyncProfileActionsCopy(), multiSiteSyncProfile.SyncsFiles(), syncLBActionExecuted, enableLBActionExecuted);
            }
        }

        /// <summary>
        /// Runs the load-balanced sync after the file sync, using a copy of the profile actions so
        /// that changes to direction, folders and the remote flag do not reach the shared profile.
        /// </summary>
        private void ExecutePostSyncLoadBalancerActions(MultiSiteSyncParameters multiSiteSyncProfile, bool isInitialSync, SyncDirection direction)
        {
            // When configuration disallows it, a skip status and a warning are recorded. If
            // configuration allows it but the runtime check below fails, the method returns
            // without recording anything.
            if (!multiSiteSyncProfile.ConfigurationAllowsFileLoadBalancingOnRemoteServersDuringESync())
            {
                SyncStatusInfoList.SaveSyncInformation(multiSiteSyncProfile, (int)SyncStatusCode.ESyncLBStartSkip, multiSiteSyncProfile.RequestState.StatusInfo, CommandStatus.InProgress, string.Empty, string.Empty);
                DebugWriter.WriteLine(WriterCategories.Join(WriterCategories.warning, WriterCategories.esync, WriterCategories.loadbalance), "Skipping as per configuration.");
                return;
            }

            if (multiSiteSyncProfile.AllowFileLoadBalancingOnRemoteServersDuringESync())
            {
                LoadBalancerParameters param = new LoadBalancerParameters();
                param.Profile = multiSiteSyncProfile.GetSyncProfileActionsCopy();
                param.Profile.SyncDirection = direction;
                param.Profile.IsRemoteSite = false;
                // Re-indexing of all documents is requested only for an initial sync.
                param.AllDocsReIndex = isInitialSync;
                // All folders are selected by default. Unless DoNotForceLBSyncDuringESync is set,
                // this is turned back to false below and templates and work area are taken from
                // the profile.
                param.Profile.SetSyncAllFolders(true);
                if (multiSiteSyncProfile.MultiSiteFolderPath != null)
                {
                    param.TargetFolderPaths = new List<string> { multiSiteSyncProfile.MultiSiteFolderPath };
                }

                param.MultiSiteId = multiSiteSyncProfile.MultiSiteId;
                if (multiSiteSyncProfile.CommonFolderIds != null)
                {
                    // ToList gives the parameters their own list instead of the profile's
                    // sequence.
                    param.CommonFolderIds = multiSiteSyncProfile.CommonFolderIds.ToList();
                }

                if (multiSiteSyncProfile.CommonFolderPaths != null)
                {
                    param.CommonFolderPaths = multiSiteSyncProfile.CommonFolderPaths.ToList();
                }

                param.SyncType = SyncType.Both;
                param.RemoteAddress = multiSiteSyncProfile.RemoteServerName;
                param.IsLocalCall = true;
                param.SyncDirection = multiSiteSyncProfile.SyncDirection;

                SyncStatusInfoList.SaveSyncInformation(multiSiteSyncProfile, (int)SyncStatusCode.ESyncLBStart, multiSiteSyncProfile.RequestState.StatusInfo, CommandStatus.LB_Start, string.Empty, string.Empty);
                // The request state is attached after the LB_Start status is saved, so the copy
                // carries the same status information as the profile.
                param.Profile.SetRequestState(multiSiteSyncProfile.RequestState);

                if (!CommonConfig.DoNotForceLBSyncDuringESync())
                {
                    param.Profile.SetSyncAllFolders(false);
                    param.Profile.SyncTemplates = multiSiteSyncProfile.SyncTemplates;
                    param.Profile.SyncWorkArea = multiSiteSyncProfile.SyncWorkArea;
                }

                try
                {
                    // The skip flag is set just before the call. The finally block resets it even
                    // if MakeLoadbalancedSyncCall throws, and ESyncLBEnd is recorded only when the
                    // call succeeds.
                    CoreSyncHelper.SetParamValueForSkipFileSyncChanges(param);
                    new SyncLoadBalanceService().MakeLoadbalancedSyncCall(param);

                    SyncStatusInfoList.SaveSyncInformation(multiSiteSyncProfile, (int)SyncStatusCode.ESyncLBEnd, multiSiteSyncProfile.RequestState.StatusInfo, CommandStatus.LB_Finished, string.Empty, string.Empty);
                }
                finally
                {
                    CoreSyncHelper.ResetParamValueForSkipFileSyncChanges(param);
                }
            }
        }

        /// <summary>
        /// Hands completion to the shared helper with the ESync type. The two flags say which
        /// load-balancer actions from SynchronizeMultiSite need undoing.
        /// </summary>
        internal void Cleanup(SyncProfileActions profileActions, bool syncsFiles, bool pauseContinueIndexingExecuted, bool enableLoadBalanceWatchersExecuted)
        {
            CoreSyncHelper.HandleFullESyncCompletion(
                            profileActions,
                            syncsFiles,
                            pauseContinueIndexingExecuted,
                            enableLoadBalanceWatchersExecuted,
                            ESyncType.ESync);
        }

        /// <summary>
        /// Logs the exception, stores its message as the last run result with the given
        /// initial-sync flag, and saves ESyncCanceled with CommandStatus.Error. It does not
        /// rethrow; SynchronizeMultiSite rethrows after calling it.
        /// </summary>
        internal void HandleError(BasicSyncProfile baseProfile, bool isInitialSync, Exception ex)
        {
            ConsoleWriter.WriteLine(ex, baseProfile);
            LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(baseProfile.SyncID, baseProfile.LocalSiteConnString, ex.Message, isInitialSync, true, true, baseProfile.SitePath, baseProfile);
            SyncStatusInfoList.SaveSyncInformation(baseProfile, (int)SyncStatusCode.ESyncCanceled, baseProfile.RequestState.StatusInfo, CommandStatus.Error, string.Empty, ex.Message);
        }
        #endregion
    }
}
