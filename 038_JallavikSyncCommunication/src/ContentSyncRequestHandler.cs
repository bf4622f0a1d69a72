/*
 * Runs one content eSync from the local side. SynchronizeContent first calls InitializeESyncRun,
 * which can stop the run early in three ways: another content eSync is already running, the
 * manager's validation hook cancels, or a strategy handler sets a cancellation flag. It then
 * prepares the sync profile and loads and compares the local and remote site configuration. Next
 * it drives a ContentSyncProcessManager through the before-run database update, the sync
 * activities, the schedule refresh, the load-balancer actions and the after-run update. A failure
 * goes to the strategy router and HandleError and is then rethrown, while Cleanup runs in the
 * finally block whatever the outcome.
 */
using Jallavik.Cms.Extensibility;
using Jallavik.FileSync.Common;
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.WindowsServices.Common;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// Holds no fields. Each run builds its own manager, so per-run state lives in the envelope's
    /// sync profile and in local variables.
    /// </summary>
    internal class ContentSyncRequestHandler
    {
        /// <summary>
        /// Returns true when the run may proceed, and false once a cancellation has already been
        /// recorded. The checks run in order and the first that cancels stops the rest. The Started
        /// status is saved before any check, so a cancelled run shows a Started entry followed by a
        /// HitException entry.
        /// </summary>
        private bool InitializeESyncRun(ContentSyncEnvelope envelope, IEntitySyncProcessManager<ContentSyncEnvelope, ContentSyncCriteria> manager)
        {
            SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.Started, envelope.SyncProfile.RequestState.StatusInfo, StatusType.Informational,
            string.Empty, string.Empty);

            DebugWriter.WriteLine("demarc", "STARTED=" + ProcessArea.ESync.ToString());

            try
            {
                // a) If another esync is already in progress, skip this item.

                if (CoreSyncHelper.SyncAlreadyInProgress(envelope.SyncProfile, ESyncType.Content))
                {
                    // HandleSyncAbnormalTermination records the exception instead of throwing it,
                    // so the caller only sees the false return.
                    this.HandleSyncAbnormalTermination(envelope.SyncProfile, manager, new AnotherESyncAlreadyInProgressException(
                        "The esync request has been cancelled as another esync is already in progress. Please try again later."));
                    return false;
                }

                // b) This is a Hook.  A user may implement a validation process.
                if (manager.ValidateBeforeEntitySync(envelope) == EntitySyncValidationResult.CancelEntitySync)
                {
                    this.HandleSyncAbnormalTermination(envelope.SyncProfile, manager, new EntitySyncValidationFailedException(
                        "The esync request has been cancelled as the eSync validation failed. Please try again later."));
                    return false;
                }

                // 5. Before sync run, trigger strategy event to find out detailed sync information to be passed and check for any cancellation.

                var args = new List<SyncCommandEventArgs>();

                // The router fills args. Any strategy handler may add an entry whose cancellation
                // arguments have Cancel set.
                ContentESyncStrategyRouter.OnAfterESyncRunStartFromLocal(envelope, args);

                if (args != null)
                {
                    // Only the first cancelling entry is used. If several strategies cancel, only
                    // its strategy type's full name appears in the message.
                    SyncCommandEventArgs syncCancelStrategy = args.Where(p => p.SyncCancellationArgs != null && p.SyncCancellationArgs.Cancel == true).FirstOrDefault();

                    if (syncCancelStrategy != null)
                    {
                        HandleSyncAbnormalTermination(envelope.SyncProfile, manager, new StrategyRequestedESyncCancellationException(
                            string.Format("The esync request has been cancelled as the eSync Strategy '{0}' requested the same. Please try again later.", syncCancelStrategy.StrategyTypeRequestingCancellation.FullName)));
                        return false;
                    }
                }
            }
            finally
            {
                // Written in finally so the demarc STARTED/END pair stays balanced even when a
                // check throws.
                DebugWriter.WriteLine("demarc", "END=" + ProcessArea.ESync.ToString());
            }

            return true;
        }

        /// <summary>
        /// Records a cancellation found before MarkESyncProcessStart. It writes error details
        /// through the manager and saves a HitException status with the message, then calls the
        /// basic completion rather than the full completion that Cleanup uses.
        /// </summary>
        private void HandleSyncAbnormalTermination(SyncProfileActions profile, IEntitySyncProcessManager<ContentSyncEnvelope, ContentSyncCriteria> manager, Exception ex)
        {
            manager.UpdateSyncDetailsInDatabaseOnError(profile, ex, true);

            SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.HitException, profile.RequestState.StatusInfo, StatusType.Error,
            string.Empty, ex.Message);

            CoreSyncHelper.HandleBasicESyncCompletion(profile);
        }

        /// <summary>
        /// A cancelled initialization returns silently. Any exception raised after that point is
        /// passed to HandleError and rethrown to the caller.
        /// </summary>
        internal void SynchronizeContent(ContentSyncEnvelope envelope, SyncCommunicationScheduledService service)
        {
            DebugWriter.WriteLine("esync", "Entered");
            
            IEntitySyncProcessManager<ContentSyncEnvelope, ContentSyncCriteria> manager = new ContentSyncProcessManager();

            if (!this.InitializeESyncRun(envelope, manager))
            {
                    // This return sits before the try block, so neither the completion strategy
                    // event nor Cleanup runs for a cancelled start.
                    return;
            }

            #region  Local Variable Declarations
            // Three states: null means SetJallavikScopeValue has not yet set it. It is passed on
            // to ExecuteSyncActivities.
            bool? s_RestoreScopeMap = null;     // Need Nullable<bool?> Cuz we want three states, null, true, and false!
            // These flags are set through ref by ExecuteSyncActivities. If an exception interrupts
            // the run before then, they stay false when handed to Cleanup.
            var pauseContinueIndexingExecuted = false;
            var enableLoadBalanceWatchersExecuted = false;

            Jallavik.FileSync.Common.SiteConfigurationData remoteSiteConfigData = null;
            Jallavik.FileSync.Common.SiteConfigurationData localSiteConfigData = null;
            #endregion

            try
            {
                // Marking the start is the first step inside the try, so every later failure still
                // reaches the full completion in Cleanup.
                CoreSyncHelper.MarkESyncProcessStart(ESyncType.Content, envelope.SyncProfile);

                // Fills the three-state restore flag through out. The flag is later passed to
                // ExecuteSyncActivities.
                CoreSyncHelper.SetJallavikScopeValue(envelope.SyncProfile, out s_RestoreScopeMap);
                envelope.SyncProfile.SourceServerName = ServiceConfiguration.GetHostName();
                envelope.SyncProfile.IsDestination = false;
                // Captures the direction here. This value is what
                // ExecutePostSyncLoadBalancerActions receives after the sync activities have run.
                var eSyncDirection = envelope.SyncProfile.SyncDirection;
                envelope.SyncProfile.SyncStartTime = DateTime.UtcNow;
                envelope.SyncProfile.Recursive = true;
                
                envelope.SyncProfile.SyncOriginalDirection = envelope.SyncProfile.SyncDirection;

                // We want to avoid localhost references
                envelope.SyncProfile.SiteUrl = envelope.SyncProfile.SiteUrl.Replace("localhost", ServiceConfiguration.GetHostName());

                // We want to ensure the Incoming Hostname is deducted on Site Service
                envelope.SyncProfile.SiteUrl = envelope.SyncProfile.SiteUrl.Replace("Jallavik.Sync.Communication/SyncCommunicationScheduleService2.svc", "Jallavik.Sync.SyncServices/SiteCommunicationService2.svc");
                FileSync.Common.DebugWriter.WriteLine("esync", "Configured esync parameters");

                // The start of the run proper is reported with status None and no message.
                SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.None, envelope.SyncProfile.RequestState.StatusInfo, StatusType.Informational,
                    string.Empty, string.Empty);

                //////////////////////////////////////////////////////////////////////////////////////////////////
                // For Load Balanced Multi-Cloud
                  localSiteConfigData = service.GetSiteConfigurationData(envelope.SyncProfile.SiteUrl, envelope.SyncProfile.LocalSiteConnString, ServiceConfiguration.GetHostName(), envelope.SyncProfile.SitePath, envelope.SyncProfile.IsLoadBalancedCall);
                // The local lookup uses this host's name, while the remote lookup uses the
                // profile's remote server name. Both use the profile's IsLoadBalancedCall flag.
                remoteSiteConfigData = service.GetSiteConfigurationData(envelope.SyncProfile.RemoteUrl, envelope.SyncProfile.RemoteSiteConnString, envelope.SyncProfile.RemoteServerName, envelope.SyncProfile.RemoteSitePath,
                                                                    envelope.SyncProfile.IsLoadBalancedCall);
                //////////////////////////////////////////////////////////////////////////////////////////////////

                
                if (localSiteConfigData != null && remoteSiteConfigData != null && localSiteConfigData.Version.ToLower() != remoteSiteConfigData.Version.ToLower())
                {
                    // Reached only when both configurations exist and their versions differ
                    // ignoring case. For example, "9.1" against "9.2" throws, but "9.1A" against
                    // "9.1a" passes. A missing configuration is reported below instead.
                    throw new SyncedSiteVersionMismatchException("Version mismatch between local and remote sites, local version is " + localSiteConfigData.Version + " and remote version is " + remoteSiteConfigData.Version);
                }
                FileSync.Common.DebugWriter.WriteLine("esync", "Completed site version checks");
                
                #region 2: Make sure MultiCloud setting is Set to false in the DB for both sites.

                /*
                 * Loads the site configuration of both sites into the sync profile for later reference.
                 * */
                try
                {
                    // The local configuration is copied into the profile with true and the remote
                    // one with false. Each connection string is then written back into the
                    // profile. A null configuration throws its own exception, which is caught
                    // below.
                    if (localSiteConfigData != null)
                    {
                        localSiteConfigData.CopyTo(envelope.SyncProfile, true);
                    }
                    else
                    {
                        throw new LocalSiteConfigDataNullException("Local site not found with given site information");
                    }
                    envelope.SyncProfile.LocalSiteConnString = localSiteConfigData.ConnectionInfo;

                    if (remoteSiteConfigData != null)
                    {
                        remoteSiteConfigData.CopyTo(envelope.SyncProfile, false);
                    }
                    else
                    {
                        throw new RemoteSiteConfigDataNullException("Remote site not found with given site information");
                    }
                    envelope.SyncProfile.RemoteSiteConnString = remoteSiteConfigData.ConnectionInfo;
                }
                catch (Exception exception)
                {
                    // Logs and saves an Error status with code None, then rethrows. The outer
                    // catch therefore also runs HandleError, which saves a HitException entry for
                    // the same failure.
                    ConsoleWriter.WriteLine(exception, envelope);
                    SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.None, envelope.SyncProfile.RequestState.StatusInfo, StatusType.Error,
                   string.Empty, exception.Message);
                    throw;
                }
                FileSync.Common.DebugWriter.WriteLine("esync", "Completed FillSiteConfigData() for local and remote sites.");
                #endregion

                // Phase 1 in wrapping up the glory ESYNC STUFF
                var manager_DataSync = manager as ContentSyncProcessManager;

                // Update local profile details in sync cmd 'OPERATION' table and remote profile details in sync cmd 'COMMAND' table
                var syncIds = manager_DataSync.UpdateSyncDetailsInDatabaseBeforeSyncRun(envelope.SyncProfile, Jallavik.FileSync.Common.SiteDBCommonData.GetInstance(), true);

                // Just out of general politeness sweet sweet blissful and joyous niceness politeness, call 'Progress Events!' 
                SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.EsyncBeforeSyncRunCompleted, envelope.SyncProfile.RequestState.StatusInfo, StatusType.Informational,
                string.Empty, string.Empty);

                // SYNC FILES => SYNC DATABASE => CONTINUE SYNCING FILES 
                manager_DataSync.ExecuteSyncActivities(envelope, s_RestoreScopeMap, remoteSiteConfigData, localSiteConfigData, ref enableLoadBalanceWatchersExecuted, ref pauseContinueIndexingExecuted, true);

                #region 3. After files and database are successfully synchronized
                // Read only after ExecuteSyncActivities, which is where the manager's list of
                // synced folder types becomes available here.
                var syncingFolders = manager_DataSync.FoldersTypesSynced;

                // Looks up the identifier registered for this profile's content eSync and attaches
                // the folder list to it.
                var uniqueEsyncIdentifier = ServiceSyncStatus.FindInCurrentlyRunningESyncIdentifiers(envelope.SyncProfile, ESyncType.Content);

                uniqueEsyncIdentifier.FoldersToSync = syncingFolders;

                // The content schedule refresh runs before the post-sync load-balancer actions.
                // The latter receive the direction captured at the start of the run.
                manager_DataSync.ExecuteContentScheduleRefresh(service, envelope.SyncProfile);
                manager_DataSync.ExecutePostSyncLoadBalancerActions(envelope.SyncProfile, envelope.CriteriaList, true, eSyncDirection);
                #endregion

                // Phase 2 in wrapping up the glory ESYNC STUFF
                manager_DataSync.UpdateSyncDetailsInDatabaseAfterSyncRun(envelope.SyncProfile, syncIds, Jallavik.FileSync.Common.SiteDBCommonData.GetInstance(), true);
            }
            catch (Exception ex)
            {
                // The strategy error event fires before HandleError. The completion event in
                // finally still fires afterwards, so strategies see both an error event and a
                // completion event for a failed run.
                ContentESyncStrategyRouter.OnAfterESyncRunErrorFromLocal(ex, envelope);

                this.HandleError(envelope.SyncProfile, manager, ex);
                throw;
            }
            finally
            {
                ContentESyncStrategyRouter.OnAfterESyncRunCompleteFromLocal(envelope);


                // Reads FoldersTypesSynced through a fresh cast because manager_DataSync is
                // declared inside the try and is out of scope here. Files are always reported as
                // synced by passing true.
                this.Cleanup(envelope.SyncProfile, true, pauseContinueIndexingExecuted, enableLoadBalanceWatchersExecuted, (manager as ContentSyncProcessManager).FoldersTypesSynced);
            }
        }
        /// <summary>
        /// Brackets the full content eSync completion with demarc lines. The END line is written in
        /// finally, so it appears even if completion throws.
        /// </summary>
        internal void Cleanup(SyncProfileActions profile, bool syncsFiles, bool pauseContinueIndexingExecuted, bool enableLoadBalanceWatchersExecuted, List<FolderToSync> foldersSynced)
        {
            DebugWriter.WriteLine("demarc", "STARTED=" + ProcessArea.EndOfESyncRun.ToString());
            try
            {
                CoreSyncHelper.HandleFullESyncCompletion(profile, syncsFiles, pauseContinueIndexingExecuted, enableLoadBalanceWatchersExecuted, ESyncType.Content, foldersSynced);
            }
            finally
            {
                DebugWriter.WriteLine("demarc", "END=" + ProcessArea.EndOfESyncRun.ToString());
            }
        }

        /// <summary>
        /// Records an exception from a run already in progress. It writes to the console, updates
        /// the database through the manager and saves a HitException status. It does not complete
        /// the run itself, because Cleanup does that in the caller's finally block.
        /// </summary>
        internal void HandleError(BasicSyncProfile profile, IEntitySyncProcessManager<ContentSyncEnvelope, ContentSyncCriteria> manager, Exception ex)
        {
            // Outgoing Exception Handling
            ConsoleWriter.WriteLine(ex, profile);
            
            manager.UpdateSyncDetailsInDatabaseOnError(profile, ex, true);

            SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.HitException, profile.RequestState.StatusInfo, StatusType.Error,
            string.Empty, ex.Message);

            // The policy's return value is ignored. Rethrowing is left to SynchronizeContent,
            // which always rethrows after this call.
            Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.ExceptionPolicy.HandleException(ex, "Log Policy");
        }
    }
}
