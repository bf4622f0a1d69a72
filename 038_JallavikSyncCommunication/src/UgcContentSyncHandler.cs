/*
 * Gathers the content items in UGC scope and runs a content sync for them, recording the status
 * when validation fails or the run throws. ExecuteSync queries the local database, the remote
 * site, or both, according to the controller profile's direction, and merges the non-null criteria
 * with no duplicates into a ContentSyncEnvelope. A ContentSyncProcessManager then validates the
 * envelope, writes sync details before the run, executes the sync activities and writes details
 * after. A validation cancel and any exception from the run are both stored in the database and
 * the sync status list rather than thrown to the caller.
 */
using Jallavik.FileSync.Common;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Jallavik.Sync.Communication
{
    [Serializable]
    class UgcContentSyncHandler : BaseUgcSyncHandler
    {
        #region Constructor

        /// <summary>
        /// Both arguments go to the base constructor; ExecuteSync reads the controller through
        /// _basicController.
        /// </summary>
        internal UgcContentSyncHandler(CoreScopeESyncController controller, string localSiteConnectionStringName) : base(controller, localSiteConnectionStringName)
        {
        }

        #endregion

        #region Public Methods

        internal override void ExecuteSync()
        {
            GetContentsForUGCScopeHandler contentsHandler = new GetContentsForUGCScopeHandler();

            GetContentsForUGCScopeParameter parameter = new GetContentsForUGCScopeParameter();
            // Unlike the taxonomy handlers, no package XML is set; the parameter carries only the
            // connection string name.
            parameter.ConnectionStringName = this._localSiteConnectionStringName;

            GetContentsForUGCScopeResult contentsResult = null;
            GetContentsForUGCScopeResult remoteResult = null;

            // Directions other than the three checked leave both results null, so the run ends at
            // the empty-list exit.
            if (this._basicController.ProfileActions.SyncDirection == SyncDirection.LocalOnly)
            {
                contentsResult = contentsHandler.Execute(parameter);
            }
            else if (this._basicController.ProfileActions.SyncDirection == SyncDirection.RemoteOnly)
            {
                // The remote call sends only the remote connection info and the remote site path
                // to the profile's remote URL.
                remoteResult = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<GetContentsForUGCScopeResult>("GetContentsForUGCScope", new object[] { this._basicController.ProfileActions.RemoteConnectionInfo, this._basicController.ProfileActions.RemoteSitePath }, this._basicController.ProfileActions.RemoteUrl);
            }
            else if (this._basicController.ProfileActions.SyncDirection == SyncDirection.Both)
            {
                contentsResult = contentsHandler.Execute(parameter);
                remoteResult = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<GetContentsForUGCScopeResult>("GetContentsForUGCScope", new object[] { this._basicController.ProfileActions.RemoteConnectionInfo, this._basicController.ProfileActions.RemoteSitePath }, this._basicController.ProfileActions.RemoteUrl);
            }

            List<ContentSyncCriteria> contentIDs = new List<ContentSyncCriteria>();
            StringBuilder contentsForLogging = new StringBuilder();

            if (null != contentsResult && contentsResult.IsSuccessful() && contentsResult.Records.Count > 0)
            {
                for (int contentIndex = 0; contentIndex < contentsResult.Records.Count; contentIndex++)
                {
                    ContentSyncCriteria criteria = contentsResult.Records[contentIndex];

                    // Null criteria are dropped, and duplicates are found with Equals, which is
                    // reference equality unless ContentSyncCriteria overrides it.
                    if (criteria != null && !contentIDs.Exists(c => c.Equals(criteria)))
                    {
                        contentIDs.Add(criteria);

                        if (LogLevel.Allowed(LogLevels.Verbose))
                        {
                            contentsForLogging.AppendFormat("{0},", criteria);
                        }
                    }
                }
            }

            if (null != remoteResult && remoteResult.IsSuccessful() && remoteResult.Records.Count > 0)
            {
                for (int contentIndex = 0; contentIndex < remoteResult.Records.Count; contentIndex++)
                {
                    ContentSyncCriteria criteria = remoteResult.Records[contentIndex];

                    if (criteria !=null && !contentIDs.Exists(c => c.Equals(criteria)))
                    {
                        contentIDs.Add(criteria);

                        if (LogLevel.Allowed(LogLevels.Verbose))
                        {
                            contentsForLogging.AppendFormat("{0},", criteria);
                        }
                    }
                }
            }

            // An empty merge logs and returns before any validation or database status update.
            if (contentIDs.Count == 0)
            {
                DebugWriter.WriteLine(TriggerTypes.ESync, "Exiting content sync as no contents were found to be synced for UGC.");
                return; 
            }
            if (LogLevel.Allowed(LogLevels.Verbose))
            {
                DebugWriter.WriteLine(TriggerTypes.DBSyncRun, string.Format("UGC Contents to be synced are: {0}.", contentsForLogging), LogLevels.Verbose);
            }

            contentIDs = contentIDs.Distinct().ToList();

            EntitySyncStatusIds syncStatusIds = null;
            // The envelope pairs the controller's profile actions with the merged criteria list.
            ContentSyncEnvelope envelope = new ContentSyncEnvelope(this._basicController.ProfileActions, contentIDs);
            IEntitySyncProcessManager<ContentSyncEnvelope, ContentSyncCriteria> processManager = new ContentSyncProcessManager();

            // A cancel from validation stops the sync before anything is written as started.
            if (processManager.ValidateBeforeEntitySync(envelope) == EntitySyncValidationResult.CancelEntitySync)
            {
                EntitySyncValidationFailedException exception = new EntitySyncValidationFailedException("The esync request has been cancelled as the eSync validation failed. Please try again later.");
                DebugWriter.WriteLine(TriggerTypes.ESync, "Exiting content sync as validation failed.");
                // The failure is recorded both through the process manager and in the sync status
                // list, then the method returns quietly.
                processManager.UpdateSyncDetailsInDatabaseOnError(this._basicController.ProfileActions, exception, false);
                SyncStatusInfoList.SaveSyncInformation(this._basicController.ProfileActions, SyncStatusCode.GeneralSyncErrorOccurred, this._basicController.ProfileActions.RequestState.StatusInfo, StatusType.Error, "", exception.Message);
                return;
            }

            try
            {
                // The IDs returned here link the before-run record to the after-run update, so the
                // two calls must use the same value.
                syncStatusIds = processManager.UpdateSyncDetailsInDatabaseBeforeSyncRun(this._basicController.ProfileActions, SiteDBCommonData.GetInstance(), false);

                // Both flags start false and are passed by reference; their values after the call
                // are not read in this method.
                bool skipSchemaCreationOnLocal = false;
                bool skipSchemaCreationOnRemote = false;

                // If this throws, the after-run update is skipped and control goes to the catch.
                processManager.ExecuteSyncActivities(envelope, this._basicController.HasJallavikScope, this._basicController.RemoteSiteConfigData, this._basicController.SiteConfigData, ref skipSchemaCreationOnLocal, ref skipSchemaCreationOnRemote, false);

                processManager.UpdateSyncDetailsInDatabaseAfterSyncRun(this._basicController.ProfileActions, syncStatusIds, SiteDBCommonData.GetInstance(), false);
            }
            catch (Exception ex)
            {
                // Errors are recorded but not rethrown, so the caller sees a normal return.
                processManager.UpdateSyncDetailsInDatabaseOnError(this._basicController.ProfileActions, ex, false);
                SyncStatusInfoList.SaveSyncInformation(this._basicController.ProfileActions, SyncStatusCode.GeneralSyncErrorOccurred, this._basicController.ProfileActions.RequestState.StatusInfo, StatusType.Error, "", ex.Message);
            }
        }
        #endregion
    }
}
