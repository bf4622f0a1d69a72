/*
 * Collects the IDs of the groups covered by a taxonomy sync package and hands them to the group
 * sync process. ExecuteSync inflates the package from the parent handler's envelope. Depending on
 * the profile's sync direction, it asks the local database, the remote site, or both for the
 * groups in scope, then merges the answers into one list with no duplicates. If the list is empty
 * it logs and stops; otherwise GroupsSyncProcessManager runs the sync with the envelope's profile
 * and the parent handler's scope flag and site configuration data.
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
    class TaxonomyGroupSyncHandler : BaseTaxonomySyncHandler
    {
        #region Constructor

        /// <summary>
        /// Both arguments go to the base constructor; ExecuteSync later reads the parent handler
        /// through _taxonomySyncHandler.
        /// </summary>
        internal TaxonomyGroupSyncHandler(PackagedTaxonomySyncHandler taxonomySyncHandler, string localSiteConnectionStringName):base(taxonomySyncHandler, localSiteConnectionStringName)
        {
        }

        #endregion

        #region Public Methods

        internal override void ExecuteSync()
        {
            GetGroupsForTaxonomyScopeHandler groupsHandler = new GetGroupsForTaxonomyScopeHandler();

            GetEntitiesForTaxonomyScopeParameter parameter = new GetEntitiesForTaxonomyScopeParameter();
            parameter.ConnectionStringName = this._localSiteConnectionStringName;

            // The package's CMS detail XML feeds both the local query and the remote call, so it
            // is read once here.
            ContentPackageSet packageData = PackageInflationHelper.GetPackage(this._taxonomySyncHandler.Envelope);
            XDocument packageXML = packageData.CmsPackageDetail;

            parameter.PackageXML = packageXML.ToString();

            GetGroupsForTaxonomyScopeResult groupsResult = null;
            GetGroupsForTaxonomyScopeResult remoteResult = null;

            // A direction other than the three checked leaves both results null, which gives an
            // empty list and the early exit below.
            if(this._taxonomySyncHandler.Envelope.SyncProfile.SyncDirection == SyncDirection.LocalOnly)
            {
                groupsResult = groupsHandler.Execute(parameter);
            }
            else if(this._taxonomySyncHandler.Envelope.SyncProfile.SyncDirection == SyncDirection.RemoteOnly)
            {
                // The remote service is called by operation name with the package XML, the remote
                // connection info and the remote site path, at the profile's remote URL.
                remoteResult = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<GetGroupsForTaxonomyScopeResult>("GetGroupsForTaxonomyScope", new object[] { packageXML.ToString(), this._taxonomySyncHandler.Envelope.SyncProfile.RemoteConnectionInfo, this._taxonomySyncHandler.Envelope.SyncProfile.RemoteSitePath }, this._taxonomySyncHandler.Envelope.SyncProfile.RemoteUrl);
            }
            else if(this._taxonomySyncHandler.Envelope.SyncProfile.SyncDirection == SyncDirection.Both)
            {
                groupsResult = groupsHandler.Execute(parameter);
                remoteResult = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<GetGroupsForTaxonomyScopeResult>("GetGroupsForTaxonomyScope", new object[] { packageXML.ToString(), this._taxonomySyncHandler.Envelope.SyncProfile.RemoteConnectionInfo, this._taxonomySyncHandler.Envelope.SyncProfile.RemoteSitePath }, this._taxonomySyncHandler.Envelope.SyncProfile.RemoteUrl);
            }

            List<long> groupIDs = new List<long>();
            StringBuilder groupIDsForLogging = new StringBuilder();

            // A null or unsuccessful result is skipped without logging, so with Both a failed side
            // still lets the other side's groups through.
            if (null != groupsResult && groupsResult.IsSuccessful() && groupsResult.Records.Count > 0)
            {
                for (int groupIndex = 0; groupIndex < groupsResult.Records.Count; groupIndex++)
                {
                    // Local IDs come first, then remote IDs not yet seen; for example local 5,7,5
                    // and remote 7,9 give the list 5,7,9 and the log text "5,7,9,".
                    if (!groupIDs.Contains(groupsResult.Records[groupIndex].GroupId.Value))
                    {
                        groupIDs.Add(groupsResult.Records[groupIndex].GroupId.Value);

                        if(LogLevel.Allowed(LogLevels.Verbose))
                        {
                            groupIDsForLogging.AppendFormat("{0},", groupsResult.Records[groupIndex].GroupId.Value);
                        }
                    }
                }
            }

            if (null != remoteResult && remoteResult.IsSuccessful() && remoteResult.Records.Count > 0)
            {
                for (int groupIndex = 0; groupIndex < remoteResult.Records.Count; groupIndex++)
                {
                    if (!groupIDs.Contains(remoteResult.Records[groupIndex].GroupId.Value))
                    {
                        groupIDs.Add(remoteResult.Records[groupIndex].GroupId.Value);

                        if(LogLevel.Allowed(LogLevels.Verbose))
                        {
                            groupIDsForLogging.AppendFormat("{0},", remoteResult.Records[groupIndex].GroupId.Value);
                        }
                    }
                }
            }

            // Nothing is synced when neither side reported a group.
            if (groupIDs.Count == 0)
            {
                DebugWriter.WriteLine(TriggerTypes.ESync, "Exiting group scope sync as no groups were found to be synced for Taxonomy.");
                return;
            }

            // The ID text is only built when verbose logging is allowed, so at other levels it is
            // empty here.
            DebugWriter.WriteLine(TriggerTypes.DBSyncRun, string.Format("Taxonomy Groups to be synced are: {0}.", groupIDsForLogging),LogLevels.Verbose);

            GroupsSyncProcessManager.ExecuteSyncActivities(groupIDs, this._taxonomySyncHandler.Envelope.SyncProfile, this._taxonomySyncHandler.HasJallavikScope, this._taxonomySyncHandler.RemoteSiteConfigData, this._taxonomySyncHandler.SiteConfigData);
        }
        #endregion

    }
}
