namespace Jallavik.Sync.Communication
{
    using Jallavik.Cms.Extensibility;
    using Jallavik.FileSync.Common;
    using Jallavik.Sync.SyncServices;
    using System;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// Signature of folder sync handler. Separated the handler from SendNotification (producer) to decouple sync process from sync trigger request
    /// </summary>
    internal class FolderSyncRequestHandler
    {
        /// <summary>
        /// Contains the steps to initiate Entity sync
        /// For folder sync, initialize = create sync service envelope, validation with manager and let any other entity register for fs start and then 
        /// call manager execution path to start the sync
        /// </summary>
        private bool InitializeESyncRun(FolderSyncEnvelope envelope, IEntitySyncProcessManager<FolderSyncEnvelope, FolderSyncCriteria> manager)
        {
            // mark that the entity sync request is read
            SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.ESyncRequestReceived, envelope.SyncProfile.RequestState.StatusInfo, StatusType.Complete, "");

            // The START and END markers are paired by the finally block below, so every early
            // return still writes END.
            DebugWriter.WriteLine(EsyncLogGroup.demarc, string.Format("STARTED={0}", ProcessArea.MainFolderSyncRequest));
            try
            {
                // Overlap guard: a second folder sync for the same profile is rejected here,
                // before anything marks this run as started.
                if (CoreSyncHelper.SyncAlreadyInProgress(envelope.SyncProfile, ESyncType.FolderSync))
                {
                    // The abnormal-termination path records the error and runs the basic
                    // completion only. The full cleanup in SynchronizeFolder is never reached,
                    // because that method returns as soon as this one yields false.
                    HandleSyncAbnormalTermination(envelope.SyncProfile, manager, new AnotherESyncAlreadyInProgressException("The esync request has been cancelled as another esync is already in progress. Please try again later."));
                    return false;
                }

                // validate sync request before start
                if (manager.ValidateBeforeEntitySync(envelope) == EntitySyncValidationResult.CancelEntitySync)
                {
                    HandleSyncAbnormalTermination(envelope.SyncProfile, manager, new EntitySyncValidationFailedException("The esync request has been cancelled as the eSync validation failed. Please try again later."));
                    return false;
                }

                // Strategies append their results to this list during the event call below. An
                // empty list means no strategy objected and the run goes ahead.
                List<SyncCommandEventArgs> strategyESyncResultList = new List<SyncCommandEventArgs>();

                // publish event before kicking off sync (folder sync manager) - register strategy handler
                FolderESyncStrategyRouter.OnAfterESyncRunStartFromLocal(envelope, strategyESyncResultList);

                // Check if any of the strategy has attempted to cancel the sync request
                if (strategyESyncResultList != null)
                {
                    // Only the first cancelling strategy is named in the message. Entries whose
                    // SyncCancellationArgs is null never cancel.
                    var firstStrategyCancellingTheSync = strategyESyncResultList.Where(p => p.SyncCancellationArgs != null && p.SyncCancellationArgs.Cancel).FirstOrDefault();
                    if (firstStrategyCancellingTheSync != null)
                    {
                        // The full type name of the requesting strategy goes into the message that
                        // is saved as the run's error text.
                        HandleSyncAbnormalTermination(envelope.SyncProfile, manager, new StrategyRequestedESyncCancellationException(string.Format("The esync request has been cancelled as the eSync Strategy '{0}' requested the same. Please try again later.", firstStrategyCancellingTheSync.StrategyTypeRequestingCancellation.FullName)));
                        return false;
                    }
                }
                // True means the run may start. Any false return above has already written the
                // error status and the completion.
                return true;
            }
            finally
            {
                DebugWriter.WriteLine(EsyncLogGroup.demarc, string.Format("END={0}", ProcessArea.MainFolderSyncRequest));
            }
        }

        /// <summary>
        /// Contains the steps to stop the entity sync from progressing. This then calls the basic sync methods to call any hooked strategies with the error
        /// </summary>
        private void HandleSyncAbnormalTermination(SyncProfileActions profile, IEntitySyncProcessManager<FolderSyncEnvelope, FolderSyncCriteria> manager, Exception ex)
        {
            // The order here is: write the error to the profile record, then save the status
            // entry, then run the completion for a run that never reached full start.
            manager.UpdateSyncDetailsInDatabaseOnError(profile, ex, true);
            SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.ErrorOccuried, profile.RequestState.StatusInfo, StatusType.Error, "", ex.Message);
            CoreSyncHelper.HandleBasicESyncCompletion(profile);
        }

        /// <summary>
        /// Calls the underlying business logic for sync operation for folder content. Also cleaning up the resources once sync is done in the same place
        /// </summary>
        public void SynchronizeFolder(FolderSyncEnvelope envelope, SyncCommunicationScheduledService service)
        {
            DebugWriter.SaveParameterState("Esync.SynchronizeFolder", envelope);

            IEntitySyncProcessManager<FolderSyncEnvelope, FolderSyncCriteria> manager = new FolderSyncProcessManager();

            // When initialization fails, it has already done its own error handling and
            // completion. Returning here skips the outer finally, so Cleanup and the complete
            // event are not run twice.
            if (!this.InitializeESyncRun(envelope, manager))
            {
                return;
            }

            // This stays null until SetJallavikScopeValue fills it. It is passed on to
            // ExecuteSyncActivities, where the groups manager reads .Value directly.
            bool? hasJallavikScope = null;

            // These flags are set by reference inside ExecuteSyncActivities, so Cleanup only
            // undoes the steps that actually ran. If an exception is thrown earlier, both stay
            // false.
            bool pauseContinueIndexingExecuted = false;
            bool enableLoadBalanceWatchersExecuted = false;

            try
            {
                try
                {
                    // From this point the run counts as in progress, and the outer finally always
                    // runs Cleanup to release it.
                    CoreSyncHelper.MarkESyncProcessStart(ESyncType.FolderSync, envelope.SyncProfile);
                    CoreSyncHelper.SetJallavikScopeValue(envelope.SyncProfile, out hasJallavikScope);
                    // The direction is read before any profile changes and is later passed to the
                    // post-sync load balancer step.
                    var syncDirection = envelope.SyncProfile.SyncDirection;
                    envelope.SyncProfile.SourceServerName = Jallavik.WindowsServices.Common.ServiceConfiguration.GetHostName();
                    envelope.SyncProfile.IsDestination = false;
                    envelope.SyncProfile.SyncStartTime = DateTime.UtcNow;
                    envelope.SyncProfile.Recursive = false;
                    // cached as other strategies gets to invoke later
                    envelope.SyncProfile.SyncOriginalDirection = envelope.SyncProfile.SyncDirection;
                    envelope.SyncProfile.SiteUrl = envelope.SyncProfile.SiteUrl.Replace("localhost", Jallavik.WindowsServices.Common.ServiceConfiguration.GetHostName());
                    // looping fix : need to update localhost name to local host name in RemoteUrl if user had provided Management Service url as remoteUrl in esync Profile.
                    envelope.SyncProfile.SiteUrl = envelope.SyncProfile.SiteUrl.Replace("Jallavik.Sync.Communication/SyncCommunicationScheduleService2.svc", "Jallavik.Sync.SyncServices/SiteCommunicationService2.svc");

                    SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.BeginningESyncRun, envelope.SyncProfile.RequestState.StatusInfo, StatusType.Complete, "");

                    SiteConfigurationData localSiteConfigData = null;
                    SiteConfigurationData remoteSiteConfigData = null;


                    // Both lookups must succeed before the profile is filled. The versions are
                    // then compared without regard to case, so "9.2" and "9.2" match while "9.2"
                    // and "9.3" throw.
                    remoteSiteConfigData = service.GetSiteConfigurationData(envelope.SyncProfile.SiteUrl, envelope.SyncProfile.LocalSiteConnString, Jallavik.WindowsServices.Common.ServiceConfiguration.GetHostName(), envelope.SyncProfile.SitePath, envelope.SyncProfile.IsLoadBalancedCall);
                    localSiteConfigData = service.GetSiteConfigurationData(envelope.SyncProfile.RemoteUrl, envelope.SyncProfile.RemoteSiteConnString, envelope.SyncProfile.RemoteServerName, envelope.SyncProfile.RemoteSitePath, envelope.SyncProfile.IsLoadBalancedCall);
                    if (remoteSiteConfigData.Version.ToLower() != localSiteConfigData.Version.ToLower())
                    {
                        throw new SyncedSiteVersionMismatchException("Version mismatch between local and remote sites, local version is " + remoteSiteConfigData.Version + " and remote version is " + localSiteConfigData.Version);
                    }

                    // An error while copying configuration into the profile is recorded as a
                    // profile issue. It is then rethrown so the outer handler also logs it as a
                    // run error.
                    try
                    {
                        if (remoteSiteConfigData != null)
                        {
                            // The second argument to CopyTo is true for the data fetched from
                            // SiteUrl and false for the data fetched from RemoteUrl.
                            remoteSiteConfigData.CopyTo(envelope.SyncProfile, true);
                        }
                        else
                        {
                            throw new LocalSiteConfigDataNullException("Local site not found with given site information");
                        }
                        envelope.SyncProfile.LocalSiteConnString = remoteSiteConfigData.ConnectionInfo;

                        if (localSiteConfigData != null)
                        {
                            localSiteConfigData.CopyTo(envelope.SyncProfile, false);
                        }
                        else
                        {
                            throw new RemoteSiteConfigDataNullException("Remote site not found with given site information");
                        }
                        envelope.SyncProfile.RemoteSiteConnString = localSiteConfigData.ConnectionInfo;
                    }
                    catch (Exception ex)
                    {
                        ConsoleWriter.WriteLine(ex, System.Reflection.MethodBase.GetCurrentMethod(), envelope);
                        SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.SyncProfileIssue, envelope.SyncProfile.RequestState.StatusInfo, StatusType.Error, "", ex.Message);
                        throw;
                    }

                    // The ids returned here belong to this run. They must be handed back to the
                    // after-run update so it closes the same records.
                    var entitySyncStatusIds = manager.UpdateSyncDetailsInDatabaseBeforeSyncRun(envelope.SyncProfile, SiteDBCommonData.GetInstance(), true);
                    SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.UpdatedServerSyncDetail, envelope.SyncProfile.RequestState.StatusInfo, StatusType.Complete, "");

                    // The calls from here on run in a fixed order: sync, schedule refresh, load
                    // balancer actions, then the final database update. The final update is
                    // skipped if any earlier step throws.
                    manager.ExecuteSyncActivities(envelope, hasJallavikScope, localSiteConfigData, remoteSiteConfigData, ref enableLoadBalanceWatchersExecuted, ref pauseContinueIndexingExecuted, true);
                    manager.ExecuteContentScheduleRefresh(service, envelope.SyncProfile);
                    manager.ExecutePostSyncLoadBalancerActions(envelope.SyncProfile, envelope.CriteriaList, true, syncDirection);
                    manager.UpdateSyncDetailsInDatabaseAfterSyncRun(envelope.SyncProfile, entitySyncStatusIds, SiteDBCommonData.GetInstance(), true);
                }
                catch (Exception ex)
                {
                    // Strategies are told about the error before it is recorded. The exception is
                    // then rethrown to the caller after the finally block has run.
                    FolderESyncStrategyRouter.OnAfterESyncRunErrorFromLocal(ex, envelope);
                    this.HandleError(envelope.SyncProfile, manager, ex);
                    throw;
                }
            }
            finally
            {
                // Called here to give the entity sync env to decide what to do with the load balancer servers, if any
                // Router can be invoked from the manager here, but then there is no way of passing over data back to entity sync process for additional usage
                FolderESyncStrategyRouter.OnAfterESyncRunCompleteFromLocal(envelope);
                // Cleanup runs on success and on failure. The flags limit it to undoing only the
                // steps that were executed.
                Cleanup(envelope.SyncProfile, true, pauseContinueIndexingExecuted, enableLoadBalanceWatchersExecuted);
            }
        }

        /// <summary>
        /// Wrap up the sync
        /// </summary>
        internal void Cleanup(SyncProfileActions profile, bool syncsFiles, bool pauseContinueIndexingExecuted, bool enableLoadBalanceWatchersExecuted)
        {
            DebugWriter.WriteLine(EsyncLogGroup.demarc, string.Format("STARTED={0}", ProcessArea.FolderSyncRequestCleanup));
            try
            {
                // The END marker is written even if the completion handling throws.
                CoreSyncHelper.HandleFullESyncCompletion(profile, syncsFiles, pauseContinueIndexingExecuted, enableLoadBalanceWatchersExecuted, ESyncType.FolderSync);
            }
            finally
            {
                DebugWriter.WriteLine(EsyncLogGroup.demarc, string.Format("END={0}", ProcessArea.FolderSyncRequestCleanup));
            }
        }

        /// <summary>
        /// Write any errors
        /// </summary>
        internal void HandleError(BasicSyncProfile profile, IEntitySyncProcessManager<FolderSyncEnvelope, FolderSyncCriteria> manager, Exception ex)
        {
            ConsoleWriter.WriteLine(ex, System.Reflection.MethodBase.GetCurrentMethod(), profile);

            // The error is written to the profile record first and the status list second. Callers
            // are left to rethrow.
            manager.UpdateSyncDetailsInDatabaseOnError(profile, ex, true);
            SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.ErrorOccuried, profile.RequestState.StatusInfo, StatusType.Error, "", ex.Message);
        }
    }
}
