using Jallavik.Cms.Extensibility;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;
using Jallavik.DbSync.Framework;
using Jallavik.FileSync.Common;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// Helpers that build and run the database part of a content eSync.
    /// </summary>
    internal static class DBSyncHelper
    {
        private static bool PreSyncStrategyCancelledSync(ISyncProfile profile)
        {
            var args = new List<SyncCommandEventArgs>();

            // A strategy cancels by setting Cancel on an entry it adds to args.
            DatabaseSyncNotificationStrategyRouter.OnAfterDatabaseSyncRunStartFromLocal(profile, args);


            #region Start - (Gauntlet code to cancel sync operation)
            if (args != null)
            {
                SyncCommandEventArgs syncCancelStrategy = args.Where(p => p.SyncCancellationArgs != null &&
                    p.SyncCancellationArgs.Cancel == true).FirstOrDefault();

                if (syncCancelStrategy != null)
                {
                    DebugWriter.WriteLine("warning",
                        string.Format("The esync request has been cancelled as the eSync Strategy '{0}' requested the same. Please try again later.",
                        syncCancelStrategy.StrategyTypeRequestingCancellation.FullName));

                    // Unlike the content eSync path, a cancel here only writes a warning and
                    // returns; the caller gets a null result.
                    return true;
                }
            }
            #endregion end

            return false;
        }


        /// <summary>
        /// This does the SYNCRO work for the Database.  The call passes in the args that make up the sync request.
        /// Once the class with SYNCRHONIZE is called, we'll have some data to work with. 
        /// </summary>
        /// <returns>Changes synchronized for devices and anchors.</returns>
        internal static DataSyncStatisticsList RunDataSync(DataSyncRequest dataSyncRequest, ISyncProfile profile, string scopeName = null)
        {
            DebugWriter.MarkMethodEntry("dbsync");
            
            // This will load the scope model, and get the right anchors set
            ScopeModelDBSyncHandler.LoadRequiredScopeModel(dataSyncRequest, profile);

            // Allow cancellation from external handler.
            DataSyncStatisticsList dataSyncStatisticsList = null;

            // The scope model loads before this check, so a cancelled run has still loaded it.
            if (PreSyncStrategyCancelledSync(profile))
            {
                // Returns null here. Callers must handle a null statistics list.
                return dataSyncStatisticsList;
            }
                
            // An admin function is always done by the eSync Service.  No offloaded Console Instance to perform a database sync.
            using (var dataSyncManager = new DataSyncManager())
            {
                #region Adding
                var eventHandlerForSite = new DataSyncProgressEventHandler(profile);
                #endregion

                try
                {
                    #region Adding
                    // The progress handler is detached in the finally block so a failed sync does
                    // not leave the profile's handler attached.
                    dataSyncManager.DataSyncProgress += eventHandlerForSite.DataSyncProgress;
                    #endregion

                    // Do the sync, and get back a DataSyncStatisticsList class that contains the summary
                    dataSyncStatisticsList = dataSyncManager.Synchronize(dataSyncRequest);
                }
                catch (System.Exception ex)
                {
                    DatabaseSyncNotificationStrategyRouter.OnAfterDatabaseSyncRunErrorFromLocal(ex, profile);

                    throw;
                }
                finally
                {
                    #region Adding
                    dataSyncManager.DataSyncProgress -= eventHandlerForSite.DataSyncProgress;
                    #endregion

                    // Runs even when Synchronize threw, so dataSyncStatisticsList may be null
                    // here.
                    if (!string.IsNullOrEmpty(scopeName))
                    {
                        RowVersionHelper.SetSyncRowVersion(profile, dataSyncStatisticsList, scopeName);
                    }

                    // Copies the database versions from the request's profile back to the caller's
                    // profile, including on failure.
                    profile.LocalDatabaseVersion = dataSyncRequest.SyncProfile.LocalDatabaseVersion;
                    profile.RemoteDatabaseVersion = dataSyncRequest.SyncProfile.RemoteDatabaseVersion;

                    DatabaseSyncNotificationStrategyRouter.OnAfterDatabaseSyncRunCompleteFromLocal(profile);
                }
            }

            // Runs only after a sync that did not throw.
            PreviewChangeCollector.CollectPreviewDBChanges(profile, dataSyncStatisticsList);

            return dataSyncStatisticsList;
        }

        /// <summary>
        /// This creates and fills in the set of args that will be required to sync the database.
        /// A user must still handle which anchors and scopes matter and which ones do not.
        /// </summary>
        /// <param name="parameters">Wads of parameters sent in <remarks>From data compiled together on varied calls.</remarks></param>
        /// <returns></returns>
        internal static DataSyncRequest CreateDataSyncRequest(CreateDataSyncRequestParameters parameters, BasicSyncProfile profile)
        {
            DebugWriter.MarkMethodEntry("dbsync");

            var dataSyncRequest = new DataSyncRequest();
            dataSyncRequest.Direction = Direction.UploadAndDownload; // Default direction - set at this level.
            dataSyncRequest.LocalSiteVersion = parameters.LocalSiteVersion;
            dataSyncRequest.SyncProfile = profile;

            DebugWriter.WriteLine("dbsync", string.Format("LocalSiteVersion={0}", dataSyncRequest.LocalSiteVersion));

            #region When an interface backup is taken slide only this setting in
            // When an Interface Backup is taken for example of Version 3 with an anchor to the Database Scope,
            // if that backup is restored at Time 'A' the bits are on Version 3 and the anchors are still on Version 3,
            // Now at Time 'B' if a Manual eSync Session occurs EXPERIENCING the row versions on that set of data
            // the remote will resend every single database object.  
            // Below without considerations to databases, the bits have to slide in scope-only 
            // for this one instance when an anchor is gone.  This is basically what we are saying.
            if (SyncEnumeration.SkipDataSyncChanges)
            {
                // After a backup restore this forces the Dne scope provider, and this overrides
                // the provider the caller set.
                parameters.DBSyncScopeProvider = SyncScopeProvider.Dne;
                DebugWriter.WriteLine("dbsync", "Detected configuration for esync AFTER a backup restore operation");
            } 
            #endregion

            dataSyncRequest.SyncScopeProvider = parameters.DBSyncScopeProvider;
            // Incoming Event:  Managers need the sync direction to choose the conflict policy.
            if (parameters.Direction == SyncDirection.UploadOnly)
            {
                // In UploadOnly mode the source and destination roles are swapped, so
                // SourceAlwaysWins becomes DownloadAlwaysWins. In every other direction it becomes
                // UploadAlwaysWins.
                dataSyncRequest.ConflictPolicy = parameters.ConflictResolutionPolicy == ConflictResolution.SourceAlwaysWins ? ConflictPolicy.DownloadAlwaysWins : ConflictPolicy.UploadAlwaysWins;
            }
            else
            {
                dataSyncRequest.ConflictPolicy = parameters.ConflictResolutionPolicy == ConflictResolution.SourceAlwaysWins ? ConflictPolicy.UploadAlwaysWins : ConflictPolicy.DownloadAlwaysWins;
            }

            switch (parameters.Direction)
            {
                // Bidirectional becomes DownloadAndUpload when SyncDirectionIsDownloadThenUpload
                // is set, and plain Bidirectional otherwise. Any direction other than
                // Bidirectional or UploadOnly keeps the UploadAndDownload default.
                case SyncDirection.Bidirectional:
                    // Scheduled Tasks:  Bidirectional, Download Only is no longer valid as we need to call a mehtod, rather than the direction.
                    if (parameters.SyncDirectionIsDownloadThenUpload)
                    {
                        dataSyncRequest.Direction = Direction.DownloadAndUpload;
                    }
                    else
                    {
                        dataSyncRequest.Direction = Direction.Bidirectional;
                        break;
                    }
                    break;

                case SyncDirection.UploadOnly:
                    dataSyncRequest.Direction = Direction.UploadOnly;
                    break;
                default:
                    dataSyncRequest.Direction = Direction.UploadAndDownload;
                    break;
            }

            dataSyncRequest.IsInitialSync = parameters.OptionalParameters.IsInitialSync;
            dataSyncRequest.ForceInitialSync = parameters.OptionalParameters.ForceInitialSync;
            dataSyncRequest.LocalConnectionString = parameters.LocalConnectionString;
            dataSyncRequest.RemoteConnectionString = parameters.RemoteConnectionString;
            dataSyncRequest.RemoteServiceUrl = parameters.RemoteServiceUrl;
            dataSyncRequest.OptionalScopeFilters = DataSyncScopeFilterHandler.AddScopeFiltersToParams(parameters);

            // A preview esync only uses the Search scope.
            var scopeNamesList = new List<string>();
            // The Search provider syncs only the one scope whose name comes from its provider and
            // version. Every other provider, including Dne, uses RealDBSyncScopes, which can leave
            // the list empty.
            if (parameters.DBSyncScopeProvider == SyncScopeProvider.Search)
            {
                scopeNamesList.Add(SyncScopeHandler.GetScopeNameForProvider(parameters.DBSyncScopeProvider, parameters.LocalSiteVersion));
                DebugWriter.WriteLine("dbsync", "Detected command for a preview esync only.");
            }
            else
            {
                foreach (var scope in parameters.RealDBSyncScopes)
                {
                    scopeNamesList.Add(scope.ToString());
                }
            }

            dataSyncRequest.SyncScopes = scopeNamesList;
            dataSyncRequest.Version = parameters.SiteVersion;
            dataSyncRequest.LocalWebUri = parameters.OptionalParameters.LocalWebUri;
            dataSyncRequest.RemoteWebUri = parameters.OptionalParameters.RemoteWebUri;
            dataSyncRequest.ProfileId = parameters.OptionalParameters.ProfileId;
            dataSyncRequest.UserId = parameters.OptionalParameters.UserId;
            // This writes to the profile passed in, since dataSyncRequest.SyncProfile is that same
            // object.
            dataSyncRequest.SyncProfile.UserTimeZone = parameters.OptionalParameters.UserTimeZone;

            DebugWriter.WriteLine("dbsync", string.Format("SiteVersion={0}", parameters.SiteVersion));

            DebugWriter.WriteLine("dbsync", "----------------------------------------------------------------------------");
            DebugWriter.WriteLine("dbsync", string.Format("The DataSyncRequest state is: Direction={0}, ConflictPolicy={1}, SyncScopeProvider={2}, SyncScopes={3}, IsInitialSync={4}, ForceInitialSync={5}", dataSyncRequest.Direction, dataSyncRequest.ConflictPolicy, dataSyncRequest.SyncScopeProvider, string.Join(",", dataSyncRequest.SyncScopes), dataSyncRequest.IsInitialSync, dataSyncRequest.ForceInitialSync));
            DebugWriter.WriteLine("dbsync", "----------------------------------------------------------------------------");
            return dataSyncRequest;
        }
    }
}
