/*
 * Gathers the content items linked to the collections in a sync profile's package and runs one
 * content sync over them. The package XML comes from the collection handler's envelope. It is sent
 * to the local site, the remote site, or both, depending on the profile's sync direction. The
 * returned criteria are merged without duplicates, validated by a ContentSyncProcessManager, and
 * then passed through that manager's before, execute and after steps. Validation failures and
 * thrown exceptions are both recorded as a failed, incomplete entity sync.
 */
using Jallavik.FileSync.Common;
using Jallavik.Sync.Entities;
using Jallavik.Sync.Framework;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Text;
using System.Xml.Linq;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// Works on behalf of one PackagedCollectionSyncHandler, whose envelope supplies the sync
    /// profile, package and site configuration data.
    /// </summary>
    [Serializable]
    class CollectionContentSyncHandler
    {

        /// <summary>
        /// Read-only source of the envelope, scope flag and local and remote site configuration
        /// used across ExecuteSync.
        /// </summary>
        PackagedCollectionSyncHandler _collectionSyncHandler;
        /// <summary>
        /// Name of the local site's connection string, used only for the local content query.
        /// </summary>
        string _localSiteConnectionStringName;

        internal CollectionContentSyncHandler(PackagedCollectionSyncHandler collectionSyncHandler, string localSiteConnectionStringName)
        {
            _collectionSyncHandler = collectionSyncHandler;
            _localSiteConnectionStringName = localSiteConnectionStringName;
        }

        /// <summary>
        /// Executes the content sync for the content associated with collections
        /// </summary>
        internal void ExecuteSync()
        {
            GetContentsForCollectionScopeHandler contentsForCollectionScopeHandler = new Jallavik.FileSync.Common.GetContentsForCollectionScopeHandler();
            GetEntitiesForCollectionScopeParameter collectionOrTaxonomyScopeParameter = new GetEntitiesForCollectionScopeParameter();
            collectionOrTaxonomyScopeParameter.ConnectionStringName = _localSiteConnectionStringName;
            
            // The package is inflated once and reused: it is serialized into the local query
            // parameter and passed again as the first argument of the remote call.
            XDocument collectionPackageXml = PackageInflationHelper.GetPackage(_collectionSyncHandler.Envelope).CmsPackageDetail;
            collectionOrTaxonomyScopeParameter.PackageXML = collectionPackageXml.ToString();
            // Both results stay null unless a direction branch fills them. A direction other than
            // Pull, Push or Both leaves the merged list empty, so the method exits early.
            GetContentsForCollectionScopeResult localCollectionContents = null;
            GetContentsForCollectionScopeResult remoteCollectionContents = null;
            // Pull reads the local site only.
            if (_collectionSyncHandler.Envelope.SyncProfile.SyncDirection == SyncDirection.Pull)
            {
                localCollectionContents = contentsForCollectionScopeHandler.Execute(collectionOrTaxonomyScopeParameter);
            }
            else if (_collectionSyncHandler.Envelope.SyncProfile.SyncDirection == SyncDirection.Push)
            {
                // The remote service gets the package XML, the remote connection info and the
                // remote site path, in that order.
                var parameters = new object[] { collectionPackageXml.ToString(), _collectionSyncHandler.Envelope.SyncProfile.RemoteConnectionInfo, _collectionSyncHandler.Envelope.SyncProfile.RemoteSitePath };
                remoteCollectionContents = RemotePeerCallHelper.GetResultFromRemoteSiteCommService <GetContentsForCollectionScopeResult>("GetContentsForCollectionScope", parameters, _collectionSyncHandler.Envelope.SyncProfile.RemoteUrl);
            }
            else if (_collectionSyncHandler.Envelope.SyncProfile.SyncDirection == SyncDirection.Both)
            {
                // Both queries the local site first and then the remote one. The local records
                // therefore come first in the merged list.
                localCollectionContents = contentsForCollectionScopeHandler.Execute(collectionOrTaxonomyScopeParameter);
                var parameters = new object[] { collectionPackageXml.ToString(), _collectionSyncHandler.Envelope.SyncProfile.RemoteConnectionInfo, _collectionSyncHandler.Envelope.SyncProfile.RemoteSitePath };
                remoteCollectionContents = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<GetContentsForCollectionScopeResult>("GetContentsForCollectionScope", parameters, _collectionSyncHandler.Envelope.SyncProfile.RemoteUrl);
            }
           
            // Accumulates unique criteria from both sides. The builder collects a comma-separated
            // trace of them, filled only at DETAIL log level.
            var finalContentSyncCriteria = new List<ContentSyncCriteria>();
            StringBuilder logMessageBuilder = new StringBuilder();
            // A result is used only if it is non-null, reports success and has at least one
            // record. A failed side is ignored rather than aborting the run.
            if ((localCollectionContents != null) && localCollectionContents.IsSuccessful() && localCollectionContents.Records.Count > 0)
            {
                for (int index = 0; index < localCollectionContents.Records.Count; index++)
                {
                    ContentSyncCriteria criteria = localCollectionContents.Records[index];
                    // Null records are skipped, and duplicates are found by a linear Equals scan
                    // of the list built so far. For example, if local returns A, B and remote
                    // returns B, C, the list ends as A, B, C.
                    if ((criteria != null) && !finalContentSyncCriteria.Exists((c) => { return c.Equals(criteria); }))
                    {
                        finalContentSyncCriteria.Add(criteria);
                        if (LogLevel.Allowed(LogLevel.DETAIL))
                        {
                            logMessageBuilder.AppendFormat("{0},", criteria);
                        }
                    }
                }
            }

            if ((remoteCollectionContents != null) && remoteCollectionContents.IsSuccessful() && remoteCollectionContents.Records.Count > 0)
            {
                for (int index = 0; index < remoteCollectionContents.Records.Count; index++)
                {
                    ContentSyncCriteria criteria = remoteCollectionContents.Records[index];
                    if ((criteria != null) && !finalContentSyncCriteria.Exists((c) => { return c.Equals(criteria); }))
                    {
                        finalContentSyncCriteria.Add(criteria);
                        if (LogLevel.Allowed(LogLevel.DETAIL))
                        {
                            logMessageBuilder.AppendFormat("{0},", criteria);
                        }
                    }
                }
            }
            // Nothing to sync on either side, so the method returns before any validation or
            // database status update.
            if (finalContentSyncCriteria.Count == 0)
            {
                DebugWriter.WriteLine("esync", "Exiting content sync as no contents were found to be synced for UGC.");
                return;
            }
            DebugWriter.WriteLine("dbsync", string.Format("Collection Contents to be synced are: {0}.", logMessageBuilder), LogLevel.DETAIL);

            EntitySyncStatusIds entitySyncStatusIds = null;
            // The merged criteria and the original profile form the envelope that every process
            // manager step below receives.
            ContentSyncEnvelope localEnvelope = new ContentSyncEnvelope(_collectionSyncHandler.Envelope.SyncProfile, finalContentSyncCriteria);
            IEntitySyncProcessManager<ContentSyncEnvelope, ContentSyncCriteria> processManager = new ContentSyncProcessManager();
            var validationResult = processManager.ValidateBeforeEntitySync(localEnvelope);

            // When validation cancels, the run is recorded as an error and saved as an incomplete
            // failure with the exception's message. No database step before the sync has run at
            // this point.
            if (validationResult == EntitySyncValidationResult.CancelEntitySync)
            {
                var blockingEntitySyncInProgressException = new EntitySyncValidationFailedException("The esync request has been cancelled as the eSync validation failed. Please try again later.");

                DebugWriter.WriteLine("esync", "Exiting content sync as validation failed.");
                processManager.UpdateSyncDetailsInDatabaseOnError(_collectionSyncHandler.Envelope.SyncProfile, blockingEntitySyncInProgressException);
                SyncStatusInfoList.SaveSyncInformation(_collectionSyncHandler.Envelope.SyncProfile, SyncStatusCode.EntitySyncIncomplete, _collectionSyncHandler.Envelope.SyncProfile.RequestState.StatusInfo, StatusType.Failure, "", blockingEntitySyncInProgressException.Message);
                return;
            }

            try
            {
                // The ids returned here are handed back to the after-run update, so these three
                // calls must keep this order.
                entitySyncStatusIds = processManager.UpdateSyncDetailsInDatabaseBeforeSyncRun(_collectionSyncHandler.Envelope.SyncProfile, SiteDBCommonData.GetInstance());
                bool hasAssets = false;
                bool hasForms = false;

                // The collection handler's scope flag and both site configurations drive the
                // actual content transfer. The two flags start false and are passed by reference.
                processManager.ExecuteSyncActivities(localEnvelope, _collectionSyncHandler.HasJallavikScope, _collectionSyncHandler.RemoteSiteConfigData, _collectionSyncHandler.SiteConfigData, ref hasAssets, ref hasForms);

                processManager.UpdateSyncDetailsInDatabaseAfterSyncRun(_collectionSyncHandler.Envelope.SyncProfile, entitySyncStatusIds, SiteDBCommonData.GetInstance());
            }
            catch (Exception exception)
            {
                // Any exception from the three steps above is stored in the same way as a
                // validation cancel, using the exception's own message.
                processManager.UpdateSyncDetailsInDatabaseOnError(_collectionSyncHandler.Envelope.SyncProfile, exception);
                SyncStatusInfoList.SaveSyncInformation(_collectionSyncHandler.Envelope.SyncProfile, SyncStatusCode.EntitySyncIncomplete, _collectionSyncHandler.Envelope.SyncProfile.RequestState.StatusInfo, StatusType.Failure, "", exception.Message);
            }
        }
    }
}
