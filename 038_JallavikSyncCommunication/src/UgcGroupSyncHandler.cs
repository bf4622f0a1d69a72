/*
 * Collects the IDs of the groups in UGC scope and hands them to the group sync process.
 * ExecuteSync queries the local database, the remote site, or both, as the controller profile's
 * sync direction selects. It merges the group IDs from the successful answers into one list with
 * no duplicates. An empty list ends the run with a log line; otherwise GroupsSyncProcessManager
 * syncs the list using the controller's profile actions, scope flag and site configuration data.
 */
using Jallavik.FileSync.Common;
using Jallavik.Sync.SyncServices;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Jallavik.Sync.Communication
{
    [Serializable]
    class UgcGroupSyncHandler : BaseUgcSyncHandler
    {
        #region Constructor

        /// <summary>
        /// Both arguments are forwarded to the base constructor and read back through
        /// _basicController and _localSiteConnectionStringName.
        /// </summary>
        internal UgcGroupSyncHandler(CoreScopeESyncController controller, string localSiteConnectionStringName) : base(controller, localSiteConnectionStringName)
        {
        }

        #endregion

        #region Public Methods

        internal override void ExecuteSync()
        {
            GetGroupsForUGCScopeHandler groupsHandler = new GetGroupsForUGCScopeHandler();

            GetGroupsForUGCScopeParameter parameter = new GetGroupsForUGCScopeParameter();
            parameter.ConnectionStringName = this._localSiteConnectionStringName;

            GetGroupsForUGCScopeResult groupsResult = null;
            GetGroupsForUGCScopeResult remoteResult = null;

            // Only LocalOnly, RemoteOnly and Both set a result; any other value leaves both null
            // and leads to the empty-list exit.
            if(this._basicController.ProfileActions.SyncDirection == SyncDirection.LocalOnly)
            {
                groupsResult = groupsHandler.Execute(parameter);
            }
            else if(this._basicController.ProfileActions.SyncDirection == SyncDirection.RemoteOnly)
            {
                // The remote operation gets the remote connection info and the site path and no
                // package data, and is sent to the profile's remote URL.
                remoteResult = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<GetGroupsForUGCScopeResult>("GetGroupsForUGCScope", new object[] { this._basicController.ProfileActions.RemoteConnectionInfo, this._basicController.ProfileActions.RemoteSitePath }, this._basicController.ProfileActions.RemoteUrl);
            }
            else if(this._basicController.ProfileActions.SyncDirection == SyncDirection.Both)
            {
                groupsResult = groupsHandler.Execute(parameter);
                remoteResult = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<GetGroupsForUGCScopeResult>("GetGroupsForUGCScope", new object[] { this._basicController.ProfileActions.RemoteConnectionInfo, this._basicController.ProfileActions.RemoteSitePath }, this._basicController.ProfileActions.RemoteUrl);
            }

            List<long> groupIDs = new List<long>();
            StringBuilder groupIDsForLogging = new StringBuilder();

            // A null or failed result adds nothing, and with Both the other side's groups are
            // still used.
            if (null != groupsResult && groupsResult.IsSuccessful() && groupsResult.Records.Count > 0)
            {
                for (int groupIndex = 0; groupIndex < groupsResult.Records.Count; groupIndex++)
                {
                    // Local IDs are taken first, then remote IDs not already present; local 2,2,6
                    // and remote 6,1 give 2,6,1 and the log text "2,6,1,".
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

            // When neither side reports a group, the run returns without calling the sync process.
            if (groupIDs.Count == 0)
            {
                DebugWriter.WriteLine(TriggerTypes.ESync, "Exiting group scope sync as no groups were found to be synced for UGC.");
                return;
            }

            if(LogLevel.Allowed(LogLevels.Verbose))
            {
                DebugWriter.WriteLine(TriggerTypes.DBSyncRun, string.Format("UGC Groups to be synced are: {0}.", groupIDsForLogging), LogLevels.Verbose);
            }

            // The merged IDs are passed on in local-then-remote order.
            GroupsSyncProcessManager.ExecuteSyncActivities(groupIDs, this._basicController.ProfileActions, this._basicController.HasJallavikScope, this._basicController.RemoteSiteConfigData, this._basicController.SiteConfigData);
        }
        #endregion
    }
}
