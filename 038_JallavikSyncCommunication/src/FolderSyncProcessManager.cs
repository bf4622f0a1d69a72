/*
 * Runs one folder-scoped sync for a profile: it checks whether the run may go ahead, syncs folder
 * data in the database, can pause load balancing on the remote side, syncs the files, and records
 * progress. Each step records its status through SyncStatusInfoList against the profile's
 * RequestState. ExecuteSyncActivities fixes the order: database sync first, then the optional
 * pre-sync load balancer actions, then file sync. The profile's RemoteUrl is rewritten in place
 * along the way, so later steps see the service path that earlier steps set. The before-run and
 * after-run database updates form a pair that passes EntitySyncStatusIds between them.
 */
namespace Jallavik.Sync.Communication
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.ServiceModel;
    using System.Text;
    using DbSync.Core;
    using DbSync.Core.Enum;
    using Jallavik.DbSync.Framework;
    using Jallavik.Sync.Entities;
    using Jallavik.Sync.Framework;
    using FileSync.Common;
    using SyncServices;

    public class FolderSyncProcessManager : IEntitySyncProcessManager<FolderSyncEnvelope, FolderSyncCriteria>
    {
        /// <summary>
        /// Validate folder sync property.
        /// </summary>
        /// <param name="envelope">Folder sync envelope.</param>
        /// <returns>Sync Validation Result.</returns>
        public EntitySyncValidationResult ValidateBeforeEntitySync(FolderSyncEnvelope envelope)
        {
			// When the global flag is already set to true, all checks are skipped and the run
			// proceeds. A null SyncProfile also falls through to ProceedNormally.
			if (envelope.GlobalFlagValidated == null || envelope.GlobalFlagValidated.Value == false)
			{
                if (envelope.SyncProfile != null)
                {
                    // A folder scope needs database sync; without it the run is cancelled after an
                    // Info status is recorded.
                    if (envelope.SyncProfile.SyncDatabase == false)
                    {
                        SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.ProfileFolderScopeSetButSyncDBNotSet, envelope.SyncProfile.RequestState.StatusInfo, StatusType.Info, "", "");
                        return EntitySyncValidationResult.CancelEntitySync;
                    }
                    else
                    {
                        EntitySyncValidationResult entitySyncValidationResult = PackagedFoldersValidator.ValidateFoldersForMultiSite(envelope);
                        // A cancel from the multi-site check returns at once, so the parent-folder
                        // check does not run.
                        if (entitySyncValidationResult == EntitySyncValidationResult.CancelEntitySync)
                        {
                            return EntitySyncValidationResult.CancelEntitySync;
                        }
                        EntitySyncValidationResult parentFoldersValidationResult = PackagedFoldersValidator.ValidateFolderParents(envelope);
                        if (parentFoldersValidationResult == EntitySyncValidationResult.CancelEntitySync)
                        {
                            return EntitySyncValidationResult.CancelEntitySync;
                        }
                        else if ((entitySyncValidationResult == EntitySyncValidationResult.None || entitySyncValidationResult == EntitySyncValidationResult.ProceedNormally)
                            && (parentFoldersValidationResult == EntitySyncValidationResult.None || parentFoldersValidationResult == EntitySyncValidationResult.ProceedNormally))
                            {
                                return EntitySyncValidationResult.ProceedNormally;
                            }
                        else if (entitySyncValidationResult != EntitySyncValidationResult.ProceedNormally && entitySyncValidationResult != EntitySyncValidationResult.None)
                        {
                            return entitySyncValidationResult;
                        }
                        else
                        {
                            return parentFoldersValidationResult;
                        }
                    }
                }
			}
            return EntitySyncValidationResult.ProceedNormally;
        }

        public EntitySyncStatusIds UpdateSyncDetailsInDatabaseBeforeSyncRun(BasicSyncProfile profile, ISiteDBCommonData siteDbCommonData, bool updateSyncStatus)
        {
            if (updateSyncStatus)
            {
                // The profile row is written only when updateSyncStatus is set. The entity status
                // update below always runs, and it returns the ids that
                // UpdateSyncDetailsInDatabaseAfterSyncRun later takes.
                LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(profile.SyncID, profile.LocalSiteConnString, profile.SitePath, profile);
            }
            return LastSyncRunResultsUpdateHandler.UpdateEntitySyncStatusInDBBeforeSyncRun(profile, siteDbCommonData);
        }

        public void UpdateSyncDetailsInDatabaseAfterSyncRun(BasicSyncProfile profile, EntitySyncStatusIds entitySyncStatusIds, ISiteDBCommonData siteDbCommonData, bool updateSyncStatus)
        {
            if (updateSyncStatus)
            {
                // The message is passed as empty and the three flags as false; the error path
                // passes ex.Message in that slot instead.
                LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(profile.SyncID, profile.LocalSiteConnString, "", false, false, false, profile.SitePath, profile);
            }
            // This runs whatever updateSyncStatus is, and it uses the ids returned by the
            // before-run update.
            LastSyncRunResultsUpdateHandler.UpdateEntitySyncStatusInDBAfterSyncRun(profile, entitySyncStatusIds, siteDbCommonData);
        }

        public void UpdateSyncDetailsInDatabaseOnError(BasicSyncProfile profile, System.Exception ex, bool updateSyncStatus)
        {
            if (updateSyncStatus)
            {
                // Only the profile row takes the error message. No entity status is written on
                // this path.
                LastSyncRunResultsUpdateHandler.UpdateSyncProfileInDB(profile.SyncID, profile.LocalSiteConnString, ex.Message, false, false, false, profile.SitePath, profile);
            }
        }

        /// <summary>
        /// The two ref flags are set to true only as each step succeeds, so the caller can tell
        /// which load balancer changes were applied. If the first call throws, neither flag is set
        /// and no status is recorded here.
        /// </summary>
        private void ExecutePreSyncLoadBalancerActions(SyncProfileActions profile, ref bool enableLoadBalanceWatchersExecuted, ref bool pauseContinueIndexingExecuted)
        {
            if (profile.AllowFileLoadBalancingOnRemoteServersDuringESync())
            {
                // enable local, disable remote action
                LoadBalancerController.EnableOrDisableLBOnAllServersLBToRemoteServer(new SyncProfileActions(profile), false, null);
                // This is set before the remote steps, so it stays true even if pausing remote
                // indexing fails below.
                enableLoadBalanceWatchersExecuted = true;
                
                // pause remote indexing
				try
				{
					// set this value so that on error, the file system changes can be deleted
                    SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.SettingUpLoadBalancing, profile.RequestState.StatusInfo, StatusType.Info, "", "");
                    // Passing false here goes with the pause-indexing step;
                    // pauseContinueIndexingExecuted becomes true only once this call returns.
                    LoadBalancerController.SendCommand(profile.RemoteUrl, profile.RemoteServerName, false, profile.GetLoadBalancingProfile(null));
                    pauseContinueIndexingExecuted = true;
                    
					// point the remote url at the data sync service
					profile.RemoteUrl = profile.RemoteUrl.Replace("Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", "Jallavik.DbSync.Service/DataSyncService.svc");
				}
				catch (System.Exception ex)
				{
					// log error
					ConsoleWriter.WriteLine(ex);

                    // The failure is recorded with code None and the error message. The bare throw
                    // that follows keeps the original stack trace.
                    SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.None, profile.RequestState.StatusInfo, StatusType.Error, "", ex.Message);

					// throw exception, aborting rest of this sync
					throw;
				}
			}
		}

        /// <summary>
        /// Post-sync counterpart to the pre-sync actions. It first checks the configuration; after
        /// that it acts only when files were synced and the profile allows remote file load
        /// balancing.
        /// </summary>
        public void ExecutePostSyncLoadBalancerActions(SyncProfileActions profile, List<FolderSyncCriteria> criteria, bool syncsFiles, SyncDirection originalSyncDirection)
        {
            // When the configuration does not allow it, the method records a skip status and
            // returns, so none of the later checks run.
            if (!profile.ConfigurationAllowsFileLoadBalancingOnRemoteServersDuringESync(true))
            {
                SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.SkippingPostSyncLoadBalanceHandling, profile.RequestState.StatusInfo, StatusType.Info, "", "");
                DebugWriter.WriteLine("esync", "Skipping as per configuration.");
                return;
            }

            if (syncsFiles && profile.AllowFileLoadBalancingOnRemoteServersDuringESync())
            {
                // Only distinct folder paths are sent. For example, criteria for A, A and B give
                // [A, B].
                LoadBalancerParameters lbParams = LoadBalanceHelper.CreateFolderSyncLoadBalanceParams(profile, criteria.Select(p => p.FolderPath).Distinct().ToList(), originalSyncDirection);
				SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.UpdatingLoadBalanceConfiguration, profile.RequestState.StatusInfo, StatusType.Warning, "", "");
                // The new load balance profile takes the caller's request state, so its status
                // entries go to the same status list.
                lbParams.Profile.SetRequestState(profile.RequestState);

				try
				{
					// The skip-file-sync setting is reset in the finally block, so it is undone
					// even if the load-balanced call throws.
					CoreSyncHelper.SetParamValueForSkipFileSyncChanges(lbParams);
					// Work area and template syncing are turned off on the load balance profile
					// before the call.
					lbParams.Profile.SyncWorkArea = false;
					lbParams.Profile.SyncTemplates = false;
					SyncLoadBalanceService service = new SyncLoadBalanceService();
					service.MakeLoadbalancedSyncCall(lbParams);
					// LoadBalanceConfigured is recorded only when the call returns without an
					// exception.
					SyncStatusInfoList.SaveSyncInformation(profile, SyncStatusCode.LoadBalanceConfigured, profile.RequestState.StatusInfo, StatusType.Warning, "", "");
				}
				finally
				{
					CoreSyncHelper.ResetParamValueForSkipFileSyncChanges(lbParams);
				}
			}
        }

        public void ExecuteSyncActivities(FolderSyncEnvelope envelope, bool? hasJallavikScope, SiteConfigurationData remoteSiteConfigData, SiteConfigurationData siteConfigData, ref bool enableLoadBalanceWatchersExecuted, ref bool pauseContinueIndexingExecuted, bool executePreSyncLoadBalancerActions)
        {
            // If the database sync throws, the exception leaves this method. Neither the load
            // balancer actions nor file sync run, and the ref flags keep the values they came in
            // with.
            RunDBSync(envelope, hasJallavikScope, remoteSiteConfigData, siteConfigData);

            if (executePreSyncLoadBalancerActions)
            {
                // This runs after the database sync and before file sync. Its RemoteUrl rewrite to
                // the data sync service is the text that RunFileSync replaces next.
                ExecutePreSyncLoadBalancerActions(envelope.SyncProfile, ref enableLoadBalanceWatchersExecuted, ref pauseContinueIndexingExecuted);
            }
            RunFileSync(envelope, remoteSiteConfigData, siteConfigData);
        }

        private static void RunFileSync(FolderSyncEnvelope envelope, SiteConfigurationData remoteSiteConfigData, SiteConfigurationData siteConfigData)
        {
            // When the file sync provider is disabled, nothing is done, not even the URL rewrite.
            if (!SyncEnumeration.DisableFileSyncProvider)
            {
                // Replace changes nothing if the URL lacks the data sync path, so the URL becomes
                // the file sync service URL only when it was left pointing at the data sync
                // service.
                envelope.SyncProfile.RemoteUrl = envelope.SyncProfile.RemoteUrl.Replace("Jallavik.DbSync.Service/DataSyncService.svc", "Jallavik.Sync.SyncServices/FileSyncService2.svc");
                ISyncProfileActions profileActions = new SyncProfileActions(envelope.SyncProfile);

                FileSyncRetryProcessManager.ExecuteFileSync(profileActions, remoteSiteConfigData, siteConfigData,
                                  new SyncOperationParams()
                                  {
                                      Filter = new List<FileSyncFilter>()
                                  {
                                      FileSyncFilter.FoldersWithoutFiles,
                                      FileSyncFilter.NoFilesAvailableInFolder,
                                      FileSyncFilter.ServerDeletedFiles,
                                      FileSyncFilter.CustomFolder,
                                      FileSyncFilter.SearchAndReplace
                                  },
                                    FoldersConfiguredForRecursiveSync = new List<FolderToSync>()
                                                                        {
                                                                            FolderToSync.AssetTemplateStockImageLibrary,
                                                                            FolderToSync.FolderQuicklinkLibrary,
                                                                            FolderToSync.MiscAssetTemplateStockFileLibrary
                                                                        }
                                }, true);

            }

        }

        private static void RunDBSync(FolderSyncEnvelope envelope, bool? hasJallavikScope, SiteConfigurationData remoteSiteConfigData, SiteConfigurationData siteConfigData)
        {
            // SyncingDatabaseInfo and SyncingComplete are recorded even when no database work
            // happens.
            SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.SyncingDatabaseInfo, envelope.SyncProfile.RequestState.StatusInfo, StatusType.Warning, "", "");

            // A null or false scope skips straight to SyncingComplete.
            if (hasJallavikScope == true)
            {
                try
                {
                    // The comparison ignores case through ToLower; a null Version on either side
                    // would throw here. The mismatch exception is thrown inside the try, so it is
                    // also recorded as DatabaseSyncFailed and rethrown.
                    if (siteConfigData.Version.ToLower() != remoteSiteConfigData.Version.ToLower())
                    {
                        throw new SyncedSiteVersionMismatchException("Version mismatch between local and remote sites, local version is " + siteConfigData.Version + " and remote version is " + remoteSiteConfigData.Version);
                    }

                    long profileID = 0;
                    // If SyncID does not parse as a number, profileID stays 0.
                    long.TryParse(envelope.SyncProfile.SyncID, out profileID);
                    OptionalDataSyncRequestParams optionalParamsRequest = new OptionalDataSyncRequestParams();

                    optionalParamsRequest.FolderIds = envelope.CriteriaList.Select(p => p.FolderId.ToString()).ToList();

                    StringBuilder folderIds = new StringBuilder();
                    // Builds a comma-separated list for logging and status, such as "12, 40" for
                    // folder ids 12 and 40, or an empty string when CriteriaList is empty.
                    for (int i = 0; i < optionalParamsRequest.FolderIds.Count; i++)
                    {
                        if (i == 0)
                        {
                            folderIds.Append(optionalParamsRequest.FolderIds[i]);
                        }
                        else
                        {
                            folderIds.Append(", " + optionalParamsRequest.FolderIds[i]);
                        }
                    }

                    DebugWriter.WriteLine("contentdp", "The folder id's being passed are: " + folderIds.ToString());
                    SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.SyncingFolders, envelope.SyncProfile.RequestState.StatusInfo, StatusType.Info, folderIds.ToString(), "");
                    optionalParamsRequest.LocalWebUri = envelope.SyncProfile.WebSitePath;
                    optionalParamsRequest.RemoteWebUri = envelope.SyncProfile.RemoteWebSitePath;
                    optionalParamsRequest.ProfileId = profileID;

                    // pass the userID and userTimeZone so the clientside knows what userid to use and how to convert the LastEditDates to the timezone of the requesting user
                    optionalParamsRequest.UserId = envelope.SyncProfile.UserId;
                    optionalParamsRequest.UserTimeZone = envelope.SyncProfile.UserTimeZone;

                    CreateDataSyncRequestParameters parameters = new CreateDataSyncRequestParameters(envelope.SyncProfile, optionalParamsRequest);
                    parameters.SetSiteProperties(siteConfigData, remoteSiteConfigData);
                    parameters.DBSyncScopeProvider = SyncScopeProvider.Jallavik;
					// The data sync request is limited to the folder database scope.
					parameters.RealDBSyncScopes = new List<SyncDBScope>() { SyncDBScope.DBScopeFolder };
                    parameters.LocalSiteVersion = CmsVersionParser.GetVersion(siteConfigData);
                    DataSyncRequest dataSyncRequest = DBSyncHelper.CreateDataSyncRequest(parameters, envelope.SyncProfile);
                    DBSyncHelper.RunDataSync(dataSyncRequest, envelope.SyncProfile, "folder");
                }
                catch (System.Exception ex)
                {
                    ConsoleWriter.WriteLine(ex);
                    // The innermost exception's message is recorded. The rethrow means
                    // SyncingComplete is not recorded for a failed run.
                    SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.DatabaseSyncFailed, envelope.SyncProfile.RequestState.StatusInfo, StatusType.Error, "", ExceptionReader.GetInnerMostError(ex).Message);
                    throw;
                }
            }

            SyncStatusInfoList.SaveSyncInformation(envelope.SyncProfile, SyncStatusCode.SyncingComplete, envelope.SyncProfile.RequestState.StatusInfo, StatusType.Warning, "", "");
        }

        public void ExecuteContentScheduleRefresh(SyncCommunicationScheduledService service, SyncProfileActions profileActions)
        {
            try
            {
                DebugWriter.WriteLine("demarc", "STARTED=" + ProcessArea.SyncProcess);
                // The finally block makes sure the END marker is written even when the refresh
                // throws, so each STARTED has a matching END.
                service.RefreshContentSchedules(profileActions);
            }
            finally
            {
                DebugWriter.WriteLine("demarc", "END=" + ProcessArea.SyncProcess);
            }
        }
    }
}
