namespace Jallavik.Sync.Communication
{
#region USING DIRECTIVES

using System;
using System.Collections.Generic;
using System.Linq;

using Jallavik.Cms.Extensibility;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Framework;
using Jallavik.Sync.SyncServices;
using Jallavik.WindowsServices.Common;
#endregion

    /// <summary>
    /// Defines logical functions that synchronize eSync template files and folders
    /// </summary>
    internal class TemplateFileSyncRequestHandler
    {
        /// <summary>
        /// True once HandleError has recorded an error for the current template file sync run
        /// </summary>
        private bool syncFailed;

        #region Methods
        /// <summary>
        /// Perform initialization tasks for an eSync run
        /// </summary>
        /// <param name="envelope">The envelope containing the information necessary for execution</param>
        /// <param name="manager">Manages the eSync process</param>
        /// <returns>True if there is no other active eSync running, false otherwise</returns>
        private bool InitializeESyncRun(TemplateFileSyncEnvelope envelope, IEntitySyncProcessManager<TemplateFileSyncEnvelope, TemplateFileSyncCriteria> manager)
        {
            // This status is saved before the in-progress check, so a refused request still leaves
            // a "starting" entry, followed by the error entry that HandleAbnormalTermination
            // writes.
            SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.STARTING_TEMPLATE_FILE_RESYNC, envelope.SyncProfile.RequestState.StatusInfo, StatusType.InProgress, "", "");

            // The STARTED and END demarcation pair brackets only the initialization checks; the
            // finally block writes END on every exit path, including both early returns.
            DebugWriter.WriteLine("demarc", "STARTED=" + ProcessArea.ESync.ToString(), 1, 15);
            try
            {
                // Ensure there is no other sync already in progress, notify caller if there is
                if (CoreSyncHelper.SyncAlreadyInProgress(envelope.SyncProfile, ESyncType.SyncAll))
                {
                    // The run has not been marked as started yet, so this path only records the
                    // error and the basic completion; Cleanup is never reached and no end marker
                    // is written.
                    this.HandleAbnormalTermination(envelope, manager, new AnotherESyncAlreadyInProgressException("The esync request has been cancelled as another esync is already in progress. Please try again later."));
                    return false;
                }

                // Determine if an eSync Strategy has requested cancellation of the process - if so, notify caller
                List<SyncCommandEventArgs> eSyncCancellationList = new List<SyncCommandEventArgs>();
                // Strategies report through the list they are passed; a strategy cancels by adding
                // an entry whose SyncCancellationArgs.Cancel is true.
                TemplateFileESyncStrategyRouter.OnAfterESyncRunStartFromLocal(envelope, eSyncCancellationList);
                if (eSyncCancellationList != null)
                {
                    // Entries without cancellation args are skipped. When several strategies
                    // cancel, only the first one in list order is named in the message.
                    var cancel = eSyncCancellationList.Where(p => p.SyncCancellationArgs != null && p.SyncCancellationArgs.Cancel).FirstOrDefault();
                    if (cancel != null)
                    {
                        this.HandleAbnormalTermination(envelope, manager, new StrategyRequestedESyncCancellationException(string.Format("The esync request has been cancelled as the eSync Strategy '{0}' requested the same. Please try again later.", cancel.StrategyTypeRequestingCancellation.FullName)));
                        return false;
                    }
                }

                // Everything is ok, so continue execution
                return true;
            }
            finally
            {
                DebugWriter.WriteLine("demarc", "END=" + ProcessArea.ESync.ToString(), 1, 49);
            }
        } // end InitializeESyncRun()



        /// <summary>
        /// Performs cleanup operations when a problem occurs during the eSync run
        /// </summary>
        /// <param name="envelope">The envelope containing the information necessary for execution</param>
        /// <param name="manager">Manages the eSync process</param>
        /// <param name="ex">The exception thrown that caused the problem</param>
        private void HandleAbnormalTermination(TemplateFileSyncEnvelope envelope, IEntitySyncProcessManager<TemplateFileSyncEnvelope, TemplateFileSyncCriteria> manager, Exception ex)
        {
            // Tell the manager that the esync has gone awry
            manager.UpdateSyncDetailsInDatabaseOnError(envelope.SyncProfile, ex, true);

            // Internal logging
            SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.ERROR_DURING_COMMUNICATION, envelope.RequestState.StatusInfo, StatusType.Error, "", ex.Message);

            // Known aberrant eSync 
            CoreSyncHelper.HandleBasicESyncCompletion(envelope.SyncProfile);
        } // end HandleAbnormalTermination()

        #endregion

        /// <summary>
        /// Synchronize template files between two sites 
        /// </summary>
        /// <param name="envelope">Contains details about two sites being sync'ed</param>
        /// <param name="service">Object containing services used by sync</param>
        public void SynchronizeTemplateFiles(TemplateFileSyncEnvelope envelope, SyncCommunicationScheduledService service)
        {
            // Debug entry marker for the whole template file sync.
            DebugWriter.MarkMethodEntry("esync", 1, false, 62);

            // Rough outline of process:
            //   - Initialize processing
            //   - Obtain profile information for sites being sync'ed
            //   - Start [formal] esync process
            //   - Start [basic prep for the] manager process
            //   - Sync files between sites
            //   - Sync related entities between sites
            //   - Update what was involved in the sync, so we can prevent multiple synchronizations from occurring simultaneously


            // Start [basic prep for the] manager process - for controlling synchronization activities for a specific entity type
            IEntitySyncProcessManager<TemplateFileSyncEnvelope, TemplateFileSyncCriteria> manager = new TemplateFileSyncProcessManager();

            // The eSync process has been requested - perform initial setup tasks necessary for eSync
            if (!InitializeESyncRun(envelope, manager))
            {
                // Returning here, before MarkESyncProcessStart, keeps the try/finally below from
                // running, so no end marker or ServerInfo reset happens for a refused run.
                return;
            }

            // Mark the start of the esync
            CoreSyncHelper.MarkESyncProcessStart(ESyncType.SyncAll, envelope.SyncProfile);

            // Obtain profile information for local and remote sites being sync'ed
            SiteConfigurationData remoteSiteConfigData = null;
            // Both variables are declared outside the try so the finally block can hand them to
            // ServerInfoCleanup. Either one is still null if the failure came before or during the
            // configuration lookup.
            SiteConfigurationData siteConfigData = null;
            this.syncFailed = false;

            try
            {
                // Initialize sync profile properties
                envelope.SyncProfile.SyncStartTime = DateTime.UtcNow;
                // From here on, a failure is recorded against the GETTING_SITE_CONFIG_INFORMATION
                // status until SYNC_STARTED is saved.
                SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.GETTING_SITE_CONFIG_INFORMATION, envelope.SyncProfile.RequestState.StatusInfo, StatusType.InProgress, "", "");
                envelope.SyncProfile.Recursive = true;
                // The direction is captured before the manager runs, so the value requested at the
                // start stays available alongside SyncDirection.
                envelope.SyncProfile.SyncOriginalDirection = envelope.SyncProfile.SyncDirection;

                // ISSUE 26355:: As a result of ISSUE 22973, SitePath was in generating the URL to the worker node for a scheduled endSync
                //             * so here we check to see if a Sync is being initiated by a scheduled procedure - if so, we presume to know
                //             * that 'localhost' is being used for SiteURL (which is correct, so we won't notice since we should be pointing
                //             * to ourselves) - the problem is that subsequent (sub)processes use the SiteURL to construct a connection path
                //             * to the other site's service, which for automated syncs invariably results since since there is no SITE_PATH
                //             * appended to URL for which to connect.  So here, we cleverly break through, and determine the worker node,
                //             * substituting that value for localhost in the URL.
                envelope.SyncProfile.SiteUrl = envelope.SyncProfile.SiteUrl.Replace("localhost", ServiceConfiguration.GetHostName());

                //PBI # 30726:: if user wants to perform Export/collect, we need to communicate with SiteCommunicationService2.svc 
                // so here we replacing siteurl end with SiteCommunicationService2.svc that handles all site export/collect
                envelope.SyncProfile.SiteUrl = envelope.SyncProfile.SiteUrl.Replace("Jallavik.Sync.Communication/SyncCommunicationScheduleService2.svc", "Jallavik.Sync.SyncServices/SiteCommunicationService2.svc");

                remoteSiteConfigData = service.GetSiteConfigurationData(envelope.SyncProfile.SiteUrl, envelope.SyncProfile.LocalSiteConnString, ServiceConfiguration.GetHostName(), envelope.SyncProfile.SitePath, envelope.SyncProfile.IsLoadBalancedCall);
                siteConfigData = service.GetSiteConfigurationData(envelope.SyncProfile.RemoteUrl, envelope.SyncProfile.RemoteSiteConnString, envelope.SyncProfile.RemoteServerName, envelope.SyncProfile.RemoteSitePath, envelope.SyncProfile.IsLoadBalancedCall);

                try
                {
                    if (remoteSiteConfigData != null)
                    {
                        // CopyTo runs first; the connection string assigned just after it is taken
                        // from ConnectionInfo and wins over whatever the copy set. The flag is
                        // true for this object and false for the other.
                        remoteSiteConfigData.CopyTo(envelope.SyncProfile, true);
                    }
                    else
                    {
                        // This throw and the one below are logged and saved by the inner catch.
                        // They are then rethrown to the outer catch, which notifies strategies and
                        // records the error a second time.
                        throw new LocalSiteConfigDataNullException("Local site not found with given site information");
                    }
                    envelope.SyncProfile.LocalSiteConnString = remoteSiteConfigData.ConnectionInfo;
                    if (siteConfigData != null)
                    {
                        siteConfigData.CopyTo(envelope.SyncProfile, false);
                    }
                    else
                    {
                        throw new RemoteSiteConfigDataNullException("Remote site not found with given site information");
                    }
                    envelope.SyncProfile.RemoteSiteConnString = siteConfigData.ConnectionInfo;
                }
                catch (Exception __catchAndWrapException)
                {
                    ConsoleWriter.WriteLine(__catchAndWrapException, "c:\\Git\\v920\\CMS\\CoreService\\Jallavik.Sync.Communication\\ESync\\RequestHandlers\\TemplateFileSyncRequestHandler.cs", 112, envelope);
                    SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.GETTING_SITE_CONFIG_INFORMATION, envelope.SyncProfile.RequestState.StatusInfo, StatusType.Error, "", __catchAndWrapException.Message);
                    // A bare throw keeps the original stack trace for the outer handler.
                    throw;
                }

                // Initialize the [shared] Manager instance with SyncProfile information
                manager.UpdateSyncDetailsInDatabaseBeforeSyncRun(envelope.SyncProfile, SiteDBCommonData.GetInstance(), true);

                SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.SYNC_STARTED, envelope.SyncProfile.RequestState.StatusInfo, StatusType.InProgress, "", "");
                bool filesSynced = false;
                bool foldersSynced = false;
                // The filesSynced and foldersSynced flags are filled by reference but are not read
                // afterwards in this method.
                manager.ExecuteSyncActivities(envelope, null, siteConfigData, remoteSiteConfigData, ref filesSynced, ref foldersSynced, false );

                // Handle LB-specific post sync behaviors 
                manager.ExecutePostSyncLoadBalancerActions(envelope.SyncProfile, new List<TemplateFileSyncCriteria>() { envelope.Criteria}, true, envelope.SyncProfile.SyncDirection);

                // Notify of completion
                manager.UpdateSyncDetailsInDatabaseAfterSyncRun(envelope.SyncProfile, null, SiteDBCommonData.GetInstance(), true);
            }
            catch (Exception ex)
            {
                // Strategies are told about the error before the manager and status list record
                // it.
                TemplateFileESyncStrategyRouter.OnAfterESyncRunErrorFromLocal(ex, envelope);
                HandleError(envelope.SyncProfile, manager, ex);
                // Rethrown so the caller sees the failure; the finally block below still runs
                // first.
                throw;
            }
            finally
            {
                try
                {
                    // Completion notification and the ServerInfo reset run on both the success
                    // path and the failure path.
                    TemplateFileESyncStrategyRouter.OnAfterESyncRunCompleteFromLocal(envelope);
                    ServerInfoCleanup(envelope.SyncProfile, siteConfigData, remoteSiteConfigData);
                }
                catch (Exception __catchAndWrapException)
                {
                    // An exception raised here leaves the finally block and replaces any exception
                    // already propagating from the catch above.
                    ConsoleWriter.WriteLine(__catchAndWrapException, "c:\\Git\\v920\\CMS\\CoreService\\Jallavik.Sync.Communication\\ESync\\RequestHandlers\\TemplateFileSyncRequestHandler.cs", 144, envelope);
                    throw;
                }
                finally
                {
                    // The nested finally makes sure the end marker is written even if the
                    // notification or the ServerInfo reset throws.
                    Cleanup(envelope.SyncProfile);
                }
            }
        }

        /// <summary>
        /// Perform cleanup tasks for an eSync run
        /// </summary>
        /// <param name="profile">The profile of the eSync run</param>
        internal void Cleanup(SyncProfileActions profile)
        {
            // The demarcation pair brackets the lifecycle end step; END is written even if
            // MarkESyncProcessEnd throws.
            DebugWriter.WriteLine("demarc", "STARTED=" + ProcessArea.ESyncProcessLifecycle.ToString(), 1, 156);
            try
            {
                // Mark the end of the esync
                CoreSyncHelper.MarkESyncProcessEnd(ESyncType.SyncAll, profile);
            }
            finally
            {
                DebugWriter.WriteLine("demarc", "END=" + ProcessArea.ESyncProcessLifecycle.ToString(), 1, 164);
            }
        } // end Cleanup()

        /// <summary>
        /// Does the Server-Info file cleaning after task completion
        /// </summary>
        /// <param name="profile"></param>
        /// <param name="remoteSiteConfigData"></param>
        /// <param name="siteConfigData"></param>
        internal void ServerInfoCleanup(BasicSyncProfile profile, SiteConfigurationData remoteSiteConfigData, SiteConfigurationData siteConfigData)
        {
            if (!this.syncFailed)
            {
                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.SYNC_COMPELETED_SUCCESFULLY, profile.RequestState.StatusInfo, StatusType.Success, "", "");
            }
            // The list is built from both configuration objects in the order they are received as
            // arguments.
            profile.RequestState.ServerInfo.Load(profile.SitePath, new List<SiteConfigurationData>() { siteConfigData, remoteSiteConfigData });
            foreach (SyncServerInfo serverInfo in profile.RequestState.ServerInfo)
            {
                if (ConnStringHelper.AreEqual(profile.LocalSiteConnString, serverInfo.ConnectionInfo))
                {
                    // An entry with an empty RemoteConnectionInfo matches any remote site, so
                    // entries with no remote recorded are also released for this local site.
                    if (ConnStringHelper.AreEqual(profile.RemoteSiteConnString, serverInfo.RemoteConnectionInfo) ||
                        serverInfo.RemoteConnectionInfo == "")
                    {
                        // Only entries matching the local connection string are changed; all other
                        // entries keep their running state.
                        serverInfo.IsSyncRunning = false;
                    }
                }
            }
            // Saving writes the updated running flags back to the same SitePath they were loaded
            // from.
            profile.RequestState.ServerInfo.Save(profile.SitePath);
        }

        /// <summary>
        /// Handles the errors, logs and saves the errors
        /// </summary>
        /// <param name="profile"></param>
        /// <param name="manager"></param>
        /// <param name="ex"></param>
        internal void HandleError(BasicSyncProfile profile, IEntitySyncProcessManager<TemplateFileSyncEnvelope,
            TemplateFileSyncCriteria> manager, Exception ex)
        {
            // The error is first written to the console log, then recorded by the manager, then
            // added to the status list.
            this.syncFailed = true;
            ConsoleWriter.WriteLine(ex, "c:\\Git\\v920\\CMS\\CoreService\\Jallavik.Sync.Communication\\ESync\\RequestHandlers\\TemplateFileSyncRequestHandler.cs", 187, profile);
            manager.UpdateSyncDetailsInDatabaseOnError(profile, ex, true);
            SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.ERROR_DURING_COMMUNICATION, profile.RequestState.StatusInfo, StatusType.Error, "", ex.Message);
        }
    } // end TemplateFileSyncRequestHandler{}
} // end namespace
