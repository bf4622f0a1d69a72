/*
 * Collects the IDs of the users covered by a taxonomy sync package and passes them to the user
 * sync process. ExecuteSync inflates the package from the parent handler's envelope. Following the
 * profile's sync direction, it queries the local database, the remote site, or both, and merges
 * the user IDs into one list in first-seen order with no duplicates. An empty list ends the run
 * with a log line; otherwise UsersSyncProcessManager syncs the list using the envelope's profile
 * and the parent handler's scope flag and configuration data.
 */
#region Using directives
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Jallavik.Sync.SyncServices;
using Jallavik.FileSync.Common;
using ContentPackageSet = Jallavik.FileSync.Common.PackageEntity;
using System.Xml.Linq;
using Jallavik.FileSync.Framework;
using Jallavik.Sync.Framework;

#endregion

namespace Jallavik.Sync.Communication
{
    [Serializable]
    class TaxonomyUserSyncHandler : BaseTaxonomySyncHandler
    {
        #region Constructor
        
        /// <summary>
        /// Both arguments are forwarded to the base constructor; the parent handler is read back
        /// through _taxonomySyncHandler.
        /// </summary>
        internal TaxonomyUserSyncHandler(PackagedTaxonomySyncHandler taxonomySyncHandler, string localSiteConnectionStringName) : base(taxonomySyncHandler, localSiteConnectionStringName)
        {
        }

        #endregion

        internal override void ExecuteSync()
        {
            GetUsersForTaxonomyScopeHandler usersHandler = new GetUsersForTaxonomyScopeHandler();

            GetEntitiesForTaxonomyScopeParameter parameter = new GetEntitiesForTaxonomyScopeParameter();
            parameter.ConnectionStringName = this._localSiteConnectionStringName;

            // The same serialized package XML is used as the local parameter and as the first
            // remote argument.
            ContentPackageSet packageData = PackageInflationHelper.GetPackage(this._taxonomySyncHandler.Envelope);
            XDocument packageXML = packageData.CmsPackageDetail;

            parameter.PackageXML = packageXML.ToString();

            GetUsersForTaxonomyScopeResult usersResult = null;
            GetUsersForTaxonomyScopeResult remoteResult = null;

            // Only LocalOnly, RemoteOnly and Both fill a result; any other direction leaves both
            // null and ends in the empty-list exit.
            if(this._taxonomySyncHandler.Envelope.SyncProfile.SyncDirection == SyncDirection.LocalOnly)
            {
                usersResult = usersHandler.Execute(parameter);
            }
            else if(this._taxonomySyncHandler.Envelope.SyncProfile.SyncDirection == SyncDirection.RemoteOnly)
            {
                // The remote operation is named by string and receives the package XML, the remote
                // connection info and the site path, sent to the profile's remote URL.
                remoteResult = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<GetUsersForTaxonomyScopeResult>("GetUsersForTaxonomyScope", new object[] { packageXML.ToString(), this._taxonomySyncHandler.Envelope.SyncProfile.RemoteConnectionInfo, this._taxonomySyncHandler.Envelope.SyncProfile.RemoteSitePath }, this._taxonomySyncHandler.Envelope.SyncProfile.RemoteUrl);
            }
            else if(this._taxonomySyncHandler.Envelope.SyncProfile.SyncDirection == SyncDirection.Both)
            {
                usersResult = usersHandler.Execute(parameter);
                remoteResult = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<GetUsersForTaxonomyScopeResult>("GetUsersForTaxonomyScope", new object[] { packageXML.ToString(), this._taxonomySyncHandler.Envelope.SyncProfile.RemoteConnectionInfo, this._taxonomySyncHandler.Envelope.SyncProfile.RemoteSitePath }, this._taxonomySyncHandler.Envelope.SyncProfile.RemoteUrl);
            }

            List<long> userIDs = new List<long>();
            StringBuilder userIDsForLogging = new StringBuilder();

            // A null or failed result contributes no IDs, but the other side's IDs are still used.
            if (null != usersResult && usersResult.IsSuccessful() && usersResult.Records.Count > 0)
            {
                for (int userIndex = 0; userIndex < usersResult.Records.Count; userIndex++)
                {
                    // A user ID reported by both sides is kept once, at its first position; local
                    // 3,4 and remote 4,8 give 3,4,8 and the log text "3,4,8,".
                    if (!userIDs.Contains(usersResult.Records[userIndex].UserId))
                    {
                        userIDs.Add(usersResult.Records[userIndex].UserId);

                        if (LogLevel.Allowed(LogLevels.Verbose))
                        {
                            userIDsForLogging.AppendFormat("{0},", usersResult.Records[userIndex].UserId);
                        }
                    }
                }
            }

            if (null != remoteResult && remoteResult.IsSuccessful() && remoteResult.Records.Count > 0)
            {
                for (int userIndex = 0; userIndex < remoteResult.Records.Count; userIndex++)
                {
                    if (!userIDs.Contains(remoteResult.Records[userIndex].UserId))
                    {
                        userIDs.Add(remoteResult.Records[userIndex].UserId);

                        if (LogLevel.Allowed(LogLevels.Verbose))
                        {
                            userIDsForLogging.AppendFormat("{0},", remoteResult.Records[userIndex].UserId);
                        }
                    }
                }
            }

            // With no users from either side, the run logs and returns without calling the sync
            // process.
            if (userIDs.Count == 0)
            {
                DebugWriter.WriteLine(TriggerTypes.ESync, "Exiting user scope sync as no users were found to be synced for Taxonomy.");
                return;
            }
            if (LogLevel.Allowed(LogLevels.Verbose))
            {
                DebugWriter.WriteLine(TriggerTypes.DBSyncRun, string.Format("Taxonomy Users to be synced are: {0}.", userIDsForLogging), LogLevels.Verbose);
            }
            // The merged IDs keep their local-then-remote order when handed on.
            UsersSyncProcessManager.ExecuteSyncActivities(userIDs, this._taxonomySyncHandler.Envelope.SyncProfile, this._taxonomySyncHandler.HasJallavikScope, this._taxonomySyncHandler.RemoteSiteConfigData, this._taxonomySyncHandler.SiteConfigData);
        }
    }
}
