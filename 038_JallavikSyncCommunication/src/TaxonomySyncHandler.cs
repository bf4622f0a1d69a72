/*
 * Finds the content items tied to a package's taxonomy scope and runs a content eSync for them.
 * BaseTaxonomySyncHandler holds the owning PackagedTaxonomySyncHandler, whose Envelope, scope flag
 * and site config data drive the run, plus the local connection-string name.
 * TaxonomyContentSyncHandler.ExecuteSync queries the local site, the remote site through its
 * communication service, or both, depending on the profile's sync direction. It merges the
 * returned criteria without duplicates and stops early if none are found. It then validates,
 * records sync details, runs the content sync activities and records details again. A validation
 * cancel, or an exception inside the run block, becomes a failed status instead of being thrown.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml.Linq;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{

    /// <summary>
    /// Marked serializable, so both fields below are part of any serialized instance.
    /// </summary>
    [Serializable]
    abstract class BaseTaxonomySyncHandler
    {
        /// <summary>
        /// The owning handler; its Envelope supplies the package and sync profile, and its scope
        /// flag and config data are passed into the content sync.
        /// </summary>
        protected PackagedTaxonomySyncHandler _taxonomySyncHandler;
        /// <summary>
        /// Connection-string name used only for the local taxonomy-scope query.
        /// </summary>
        protected string _localSiteConnectionStringName;

        protected BaseTaxonomySyncHandler(PackagedTaxonomySyncHandler taxonomySyncHandler, string localSiteConnectionStringName)
        {
            _taxonomySyncHandler = taxonomySyncHandler;
            _localSiteConnectionStringName = localSiteConnectionStringName;
        }

        /// <summary>
        /// Subclasses perform one taxonomy-driven sync; the content handler below returns normally
        /// on empty results or failed validation rather than throwing.
        /// </summary>
        internal abstract void ExecuteSync();

    }

    [Serializable]
    class TaxonomyContentSyncHandler : BaseTaxonomySyncHandler
    {
        /// <summary>
        /// Passes both values straight to the base without checks, so a null owner only fails once
        /// ExecuteSync dereferences it.
        /// </summary>
        internal TaxonomyContentSyncHandler(PackagedTaxonomySyncHandler taxonomySyncHandler, string localSiteConnectionStringName) : base(taxonomySyncHandler, localSiteConnectionStringName) { }

        internal override void ExecuteSync()
        {
            var handler = new GetContentsForTaxonomyScopeHandler();
            // The local query gets the package XML plus the local connection name; the remote call
            // instead sends the same XML with the remote connection info and site path.
            var p = new GetEntitiesForTaxonomyScopeParameter();
            p.ConnectionStringName = this._localSiteConnectionStringName;
            // The package is inflated once, and its XML string feeds both the local parameter and
            // the remote call arguments.
            XDocument syncPackage = PackageInflationHelper.GetPackage(this._taxonomySyncHandler.Envelope).CmsPackageDetail;
            p.PackageXML = syncPackage.ToString();

            // Both stay null for any direction not matched below, which leads to the
            // empty-contents exit.
            GetContentsForTaxonomyScopeResult localResult = null;
            GetContentsForTaxonomyScopeResult remoteResult = null;

            // LocalToLocal queries only this site.
            if (_taxonomySyncHandler.Envelope.SyncProfile.SyncDirection == SyncDirection.LocalToLocal)
            {
                localResult = handler.Execute(p);
            }
            else if (_taxonomySyncHandler.Envelope.SyncProfile.SyncDirection == SyncDirection.RemoteServerToLocal)
            {
                // RemoteServerToLocal asks only the remote site, naming the service method and
                // sending package XML, remote connection info and remote site path to the
                // profile's remote URL.
                remoteResult = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<GetContentsForTaxonomyScopeResult>(
                    "GetContentsForTaxonomyScope",
                    new object[] { syncPackage.ToString(), this._taxonomySyncHandler.Envelope.SyncProfile.RemoteConnectionInfo, this._taxonomySyncHandler.Envelope.SyncProfile.RemoteSitePath },
                    this._taxonomySyncHandler.Envelope.SyncProfile.RemoteUrl);
            }
            else if (_taxonomySyncHandler.Envelope.SyncProfile.SyncDirection == SyncDirection.TwoWay)
            {
                // TwoWay queries both sides, local first; an exception from either call leaves
                // ExecuteSync before any status or database update.
                localResult = handler.Execute(p);
                remoteResult = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<GetContentsForTaxonomyScopeResult>(
                    "GetContentsForTaxonomyScope",
                    new object[] { syncPackage.ToString(), this._taxonomySyncHandler.Envelope.SyncProfile.RemoteConnectionInfo, this._taxonomySyncHandler.Envelope.SyncProfile.RemoteSitePath },
                    this._taxonomySyncHandler.Envelope.SyncProfile.RemoteUrl);
            }

            // contents is the merged list without duplicates; contentIdsToSync is only a log
            // string, filled only when log level 2 is allowed.
            List<ContentSyncCriteria> contents = new List<ContentSyncCriteria>();
            StringBuilder contentIdsToSync = new StringBuilder();

            // A result counts only if it is non-null, successful and non-empty; a failed result on
            // one side is ignored while the other side's records are still used.
            if (localResult != null && localResult.IsSuccessful() && localResult.Records.Count > 0)
            {
                for (int i = 0; i < localResult.Records.Count; i++)
                {
                    var criteria = localResult.Records[i];
                    if (criteria != null)
                    {
                        // Duplicates are found by Equals in a linear scan, so merging n records
                        // takes up to n² comparisons; local [A, B] and remote [B, C] give [A, B,
                        // C].
                        if (!contents.Exists(c => c.Equals(criteria)))
                        {
                            contents.Add(criteria);
                            if (LogLevel.Allowed(2))
                                contentIdsToSync.AppendFormat("{0},", criteria);
                        }
                    }
                }
            }

            // Remote records merge after local ones, so an item returned by both sides keeps its
            // local instance.
            if (remoteResult != null && remoteResult.IsSuccessful() && remoteResult.Records.Count > 0)
            {
                for (int i = 0; i < remoteResult.Records.Count; i++)
                {
                    var criteria = remoteResult.Records[i];
                    if (criteria != null)
                    {
                        if (!contents.Exists(c => c.Equals(criteria)))
                        {
                            contents.Add(criteria);
                            if (LogLevel.Allowed(2))
                                contentIdsToSync.AppendFormat("{0},", criteria);
                        }
                    }
                }
            }

            // Returns with no status saved when nothing was found, including when every query
            // failed or returned no records.
            if (contents.Count == 0)
            {
                DebugWriter.WriteLine(
                    "esync",
                    "Exiting content sync as no contents were found to be synced for UGC.",
                    1,
                    98);
                return;
            }

            // The list ends with a trailing comma and is empty when log level 2 is not allowed.
            DebugWriter.WriteLine(
                  "dbsync",
                    string.Format("Taxonomy Contents to be synced are: {0}.", contentIdsToSync),
                    2,
                    103);

            EntitySyncStatusIds entitySyncStatusIds = null;
            // The content envelope reuses the package's sync profile, so the content run is
            // recorded against that profile.
            ContentSyncEnvelope contentEnvelope = new ContentSyncEnvelope(_taxonomySyncHandler.Envelope.SyncProfile, contents);

            IEntitySyncProcessManager<ContentSyncEnvelope, ContentSyncCriteria> contentSyncProcessManager = new ContentSyncProcessManager();

            // Validation runs before any database record is written; a cancel returns without the
            // before-run update.
            if (contentSyncProcessManager.ValidateBeforeEntitySync(contentEnvelope) == EntitySyncValidationResult.CancelEntitySync)
            {
                // Created only to carry its message into the error records; it is never thrown.
                EntitySyncValidationFailedException exception = new EntitySyncValidationFailedException(
                    "The esync request has been cancelled as the eSync validation failed. Please try again later.");
                DebugWriter.WriteLine(
                    "esync",
                    "Exiting content sync as validation failed.",
                    1,
                    114);
                // The database is updated with the validation exception first, then the status is
                // set to Failed with its message.
                contentSyncProcessManager.UpdateSyncDetailsInDatabaseOnError(_taxonomySyncHandler.Envelope.SyncProfile, exception, false);

                //Update eSync-status (end).
                SyncStatusInfoList.SaveSyncInformation(_taxonomySyncHandler.Envelope.SyncProfile,
                    SyncStatusCode.ContentEntitySyncValidationFailed, _taxonomySyncHandler.Envelope.SyncProfile.RequestState.StatusInfo, StatusType.Failed,
                        string.Empty, exception.Message);
                return;
            }

            try
            {
                // Returns the ids that the after-run update needs to close the same records.
                entitySyncStatusIds = contentSyncProcessManager.UpdateSyncDetailsInDatabaseBeforeSyncRun(_taxonomySyncHandler.Envelope.SyncProfile,
                SiteDBCommonData.GetInstance(), false);

                // Filled by ExecuteSyncActivities through ref; this method does not read them
                // afterwards.
                bool rollBackPerformed = false;
                bool entitySyncInProgress = false;

                // The trailing false matches the false passed to the before-run, after-run and
                // error updates.
                contentSyncProcessManager.ExecuteSyncActivities(contentEnvelope,
                                                                            _taxonomySyncHandler.HasJallavikScope,
                                                                            _taxonomySyncHandler.RemoteSiteConfigData,
                                                                            _taxonomySyncHandler.SiteConfigData,
                                                                            ref rollBackPerformed, ref entitySyncInProgress, false);

                //ESync this is an independent run for content to sync as there no topics associated directly with the package.
                contentSyncProcessManager.UpdateSyncDetailsInDatabaseAfterSyncRun(_taxonomySyncHandler.Envelope.SyncProfile, entitySyncStatusIds, SiteDBCommonData.GetInstance(), false);
            }
            catch (Exception exception)
            {
                // Catches exceptions from the before-run update, the sync activities or the
                // after-run update; the failure is recorded and not rethrown, so the caller sees a
                // normal return.
                contentSyncProcessManager.UpdateSyncDetailsInDatabaseOnError(_taxonomySyncHandler.Envelope.SyncProfile, exception, false);

                SyncStatusInfoList.SaveSyncInformation(_taxonomySyncHandler.Envelope.SyncProfile,
                    SyncStatusCode.ContentEntitySyncValidationFailed, _taxonomySyncHandler.Envelope.SyncProfile.RequestState.StatusInfo, StatusType.Failed,
                    string.Empty, exception.Message);
            }
        }
    }
}
