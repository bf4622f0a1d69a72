/*
 * Finds the content referenced by a packaged menu and syncs it as a content eSync. It reads the
 * package detail from the menu handler's envelope. It then fetches matching content criteria from
 * the local database, the remote site, or both, depending on the profile's sync direction, and
 * merges them into one list without duplicates. That list goes through ContentSyncProcessManager
 * in a fixed order: validate, record sync details before the run, execute the sync activities,
 * then record details after the run. Validation failures and thrown errors are written to the
 * database and the status list instead of being passed to the caller.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Jallavik.Sync.Common;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{
    [Serializable]
    internal class MenuContentSyncHandler
    {
        /// <summary>
        /// Supplies the envelope, sync profile, scope flag and both site configurations used
        /// throughout the run.
        /// </summary>
        private PackagedMenuSyncHandler _menuSyncHandler;
        /// <summary>
        /// Connection string name used only by the local query; the remote call uses the profile's
        /// remote connection info instead.
        /// </summary>
        private string _localSiteConnectionStringName;

        internal MenuContentSyncHandler(PackagedMenuSyncHandler menuSyncHandler, string localSiteConnectionStringName)
        {
            _menuSyncHandler = menuSyncHandler;
            _localSiteConnectionStringName = localSiteConnectionStringName;
        }

        /// <summary>
        /// Searches through the menu content xml to find content that will need to be synced.
        /// </summary>
        internal void ExecuteSync()
        {
            // basically we build three lists of content, local list, remote list, and combined list
            GetContentsForMenuScopeHandler GetContentsForMenuScopeHandler = new GetContentsForMenuScopeHandler();

            // The same package XML string goes to the local query and to the remote call, so both
            // sides select content from the same menu package.
            GetEntitiesForMenuScopeParameter parameters = new GetEntitiesForMenuScopeParameter();
            parameters.ConnectionStringName = _localSiteConnectionStringName;
            var xmlPackage = PackageInflationHelper.GetPackage(_menuSyncHandler.Envelope).CmsPackageDetail;
            parameters.PackageXML = xmlPackage.ToString();

            GetContentsForMenuScopeResult localRecords = null;
            GetContentsForMenuScopeResult remoteRecords = null;

            // A direction other than Down, Up or Both leaves both results null, so the method ends
            // at the empty-list check without syncing.
            if (_menuSyncHandler.Envelope.SyncProfile.SyncDirection == SyncDirection.Down)
            {
                // sync direction: DOWN? retrieve content from local database only
                localRecords = GetContentsForMenuScopeHandler.Execute(parameters);
            }
            else if (_menuSyncHandler.Envelope.SyncProfile.SyncDirection == SyncDirection.Up)
            {
                // sync direction: UP? retrieve content from remote database only
                remoteRecords = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<GetContentsForMenuScopeResult>("GetContentsForMenuScope", new object[] { xmlPackage.ToString(), _menuSyncHandler.Envelope.SyncProfile.RemoteConnectionInfo, _menuSyncHandler.Envelope.SyncProfile.RemoteSitePath }, _menuSyncHandler.Envelope.SyncProfile.RemoteUrl);
            }
            else if (_menuSyncHandler.Envelope.SyncProfile.SyncDirection == SyncDirection.Both)
            {
                // sync direction: UP and DOWN? retrieve content from local and remote databases
                localRecords = GetContentsForMenuScopeHandler.Execute(parameters);
                remoteRecords = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<GetContentsForMenuScopeResult>("GetContentsForMenuScope", new object[] { xmlPackage.ToString(), _menuSyncHandler.Envelope.SyncProfile.RemoteConnectionInfo, _menuSyncHandler.Envelope.SyncProfile.RemoteSitePath }, _menuSyncHandler.Envelope.SyncProfile.RemoteUrl);
            }

            // Combine returned local and remote results in to a single list,
            // does not contain duplicates
            List<ContentSyncCriteria> combinedCriteria = new List<ContentSyncCriteria>();

            // for logging purposes
            StringBuilder logDetail = new StringBuilder();

            // for local results
            if ((localRecords != null) && localRecords.IsSuccessful() && (localRecords.Records.Count > 0))
            {
                // A local result is used only when it is not null, is successful and holds
                // records. Null entries are skipped, and an entry is added only if no entry
                // already in the list is Equal to it.
                for (int index = 0; index < localRecords.Records.Count; ++index)
                {
                    ContentSyncCriteria criteria = localRecords.Records[index];

                    if (criteria != null)
                    {
                        if (!combinedCriteria.Exists(c => c.Equals(criteria)))
                        {
                            combinedCriteria.Add(criteria);

                            // An entry is added to the log text only when Detail logging is
                            // allowed, and each one is followed by a comma.
                            if (LogLevel.Allowed(LogLevel.Detail))
                            {
                                logDetail.AppendFormat("{0},", criteria);
                            }
                        }
                    }
                }
            }

            // for remote results
            if ((remoteRecords != null) && remoteRecords.IsSuccessful() && (remoteRecords.Records.Count > 0))
            {
                // Remote entries pass the same checks after the local ones, so the first-seen
                // order is kept. For example, local [A, B] and remote [B, C] combine to [A, B, C].
                for (int index = 0; index < remoteRecords.Records.Count; ++index)
                {
                    ContentSyncCriteria criteria = remoteRecords.Records[index];

                    if (criteria != null)
                    {
                        if (!combinedCriteria.Exists(c => c.Equals(criteria)))
                        {
                            combinedCriteria.Add(criteria);

                            if (LogLevel.Allowed(LogLevel.Detail))
                            {
                                logDetail.AppendFormat("{0},", criteria);
                            }
                        }
                    }
                }
            }

            // if there is no content to sync, exit the handler
            if (combinedCriteria.Count == 0)
            {
                DebugWriter.WriteLine(DebugArea.ESync, "Exiting content sync as no contents were found to be synced for UGC.");
                return;
            }
            else
            {
                DebugWriter.WriteLine(DebugArea.DBSync, String.Format("Menu Contents to be synced are: {0}.", logDetail), LogLevel.Detail);
            }

            // provision status table and prepare envelope to sync content
            EntitySyncStatusIds profileSyncStatusIds = null;
            // The content envelope pairs the menu envelope's sync profile with the merged
            // criteria.
            ContentSyncEnvelope syncEnvelope = new ContentSyncEnvelope(_menuSyncHandler.Envelope.SyncProfile, combinedCriteria);
            IEntitySyncProcessManager<ContentSyncEnvelope, ContentSyncCriteria> entitySyncProcessManager
                = new ContentSyncProcessManager();

            // validate to see if content sync can be run
            if (entitySyncProcessManager.ValidateBeforeEntitySync(syncEnvelope) == EntitySyncValidationResult.CancelEntitySync)
            {
                // When validation cancels the run, the before-run details are never written. The
                // error details and a status entry carrying this exception's message are saved,
                // and the method returns without syncing.
                EntitySyncValidationFailedException eSyncValidationFailEx = new EntitySyncValidationFailedException("The esync request has been cancelled as the eSync validation failed. Please try again later.");
                DebugWriter.WriteLine(DebugArea.ESync, "Exiting content sync as validation failed.");
                entitySyncProcessManager.UpdateSyncDetailsInDatabaseOnError(_menuSyncHandler.Envelope.SyncProfile, eSyncValidationFailEx, false);
                SyncStatusInfoList.SaveSyncInformation(_menuSyncHandler.Envelope.SyncProfile, SyncStatusCode.PermissionValidationFailed, _menuSyncHandler.Envelope.SyncProfile.RequestState.StatusInfo, StatusType.Detail, "", eSyncValidationFailEx.Message);
                return;
            }

            try
            {
                // update profile sync status info. sync status info is specific to this content package
                profileSyncStatusIds = entitySyncProcessManager.UpdateSyncDetailsInDatabaseBeforeSyncRun(_menuSyncHandler.Envelope.SyncProfile, SiteDBCommonData.GetInstance(), false);

                // invoke the command to the entity type's sync commands
                bool hasFailures = false;
                bool hasCancellations = false;
                // Passes the menu handler's scope flag and both site configurations on to the
                // content sync activities.
                entitySyncProcessManager.ExecuteSyncActivities(syncEnvelope, _menuSyncHandler.HasJallavikScope, _menuSyncHandler.RemoteSiteConfigData, _menuSyncHandler.SiteConfigData, ref hasFailures, ref hasCancellations, false);

                // update profile sync status info. this must be done when command is done.
                entitySyncProcessManager.UpdateSyncDetailsInDatabaseAfterSyncRun(_menuSyncHandler.Envelope.SyncProfile, profileSyncStatusIds, SiteDBCommonData.GetInstance(), false);
            }
            catch (Exception ex)
            {
                // An exception from any of the three steps is recorded on the profile's sync
                // details and in the status list with its message. It is not rethrown, so the
                // method returns normally.
                entitySyncProcessManager.UpdateSyncDetailsInDatabaseOnError(_menuSyncHandler.Envelope.SyncProfile, ex, false);
                SyncStatusInfoList.SaveSyncInformation(_menuSyncHandler.Envelope.SyncProfile, SyncStatusCode.PermissionValidationFailed, _menuSyncHandler.Envelope.SyncProfile.RequestState.StatusInfo, StatusType.Detail, "", ex.Message);
            }
        }
    }
}
