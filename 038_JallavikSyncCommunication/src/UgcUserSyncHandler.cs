/*
 * Gathers the user IDs for a UGC user scope sync from the local site, the remote site or both,
 * depending on the profile's sync direction. It merges them into one list without duplicates and
 * hands that list to the users sync process manager. Local users come from a handler run against
 * the local connection string. Remote users come from the remote site communication service at the
 * profile's remote URL. If neither side yields a user, the method logs this and returns without
 * syncing.
 */
using Jallavik.FileSync.Common;
using System;
using System.Collections.Generic;
using System.Text;

namespace Jallavik.Sync.Communication
{
    [Serializable]
    internal class UgcUserSyncHandler : BaseUgcSyncHandler
    {
        /// <summary>
        /// Both arguments go to the base constructor, which throws when the connection string name
        /// is null.
        /// </summary>
        internal UgcUserSyncHandler(CoreScopeESyncController controller, string localSiteConnectionStringName) : base(controller, localSiteConnectionStringName)
        {
        }

        #region Public

        internal override void ExecuteSync()
        {
            GetUsersForUGCScopeHandler usersHandler = new GetUsersForUGCScopeHandler();
            GetUsersForUGCScopeParameter parameters = new GetUsersForUGCScopeParameter();
            parameters.ConnectionStringName = _localSiteConnectionStringName;

            GetUsersForUGCScopeResult localResult = null;
            GetUsersForUGCScopeResult remoteResult = null;

            // Direction decides which sides are queried; any other value leaves both results null
            // and leads to the no-users exit below.
            if (_basicController.ProfileActions.SyncDirection == SyncDirection.LocalToRemote)
            {
                localResult = usersHandler.Execute(parameters);
            }
            else if (_basicController.ProfileActions.SyncDirection == SyncDirection.RemoteToLocal)
            {
                // Sends the remote connection info and site path to the remote URL from the
                // profile's actions.
                remoteResult = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<GetUsersForUGCScopeResult>("GetUsersForUGCScope", new object[] { _basicController.ProfileActions.RemoteConnectionInfo, _basicController.ProfileActions.RemoteSitePath }, _basicController.ProfileActions.RemoteUrl);
            }
            else if (_basicController.ProfileActions.SyncDirection == SyncDirection.BothWays)
            {
                localResult = usersHandler.Execute(parameters);
                remoteResult = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<GetUsersForUGCScopeResult>("GetUsersForUGCScope", new object[] { _basicController.ProfileActions.RemoteConnectionInfo, _basicController.ProfileActions.RemoteSitePath }, _basicController.ProfileActions.RemoteUrl);
            }

            // Keeps first-seen order, local IDs before remote; each Contains check scans the whole
            // list, so the merge cost grows with the square of the user count.
            List<long> userIds = new List<long>(); 
            StringBuilder userIdString = new StringBuilder(); 
            // A failed or empty result from one side is skipped, not treated as an error; for
            // example, a local failure with remote IDs 5 and 7 still syncs 5 and 7.
            if (localResult != null && localResult.IsSuccessful() && localResult.Records.Count > 0)
            {
                for (int userIndex = 0; userIndex < localResult.Records.Count; userIndex++)
                {
                    if (!userIds.Contains(localResult.Records[userIndex].UserId))
                    {
                        userIds.Add(localResult.Records[userIndex].UserId);
                        // ID text is built only when debug logging is allowed and is used only in
                        // the debug log below.
                        if (LogLevel.Allowed(LogLevel.DEBUG))
                        {
                            userIdString.AppendFormat("{0},", localResult.Records[userIndex].UserId);
                        }
                    }
                }
            }

            if (remoteResult != null && remoteResult.IsSuccessful() && remoteResult.Records.Count > 0)
            {
                for (int userIndex = 0; userIndex < remoteResult.Records.Count; userIndex++)
                {
                    // IDs already taken from the local result are skipped; local 1,2 and remote
                    // 2,3 give 1,2,3.
                    if (!userIds.Contains(remoteResult.Records[userIndex].UserId))
                    {
                        userIds.Add(remoteResult.Records[userIndex].UserId);
                        if (LogLevel.Allowed(LogLevel.DEBUG))
                        {
                            userIdString.AppendFormat("{0},", remoteResult.Records[userIndex].UserId);
                        }
                    }
                }
            }
            
            // Reached when both sides failed, returned no records or were not queried.
            if (userIds.Count == 0)
            {
                DebugWriter.WriteLine(ComponentCommLog.BLANK_ESYNC, "Exiting user scope sync as no users were found to be synced for UGC.");
                return;
            }

            if (LogLevel.Allowed(LogLevel.DEBUG))
            {
                DebugWriter.WriteLine(ComponentCommLog.BLANK_DBSYNC, string.Format("UGC Users to be synced are: {0}.", userIdString), LogLevel.DEBUG);
            }
            // Besides the IDs, the controller supplies the profile actions, the scope flag and
            // both sites' configuration data.
            UsersSyncProcessManager.ExecuteSyncActivities(userIds, _basicController.ProfileActions, _basicController.HasJallavikScope, _basicController.RemoteSiteConfigData, _basicController.SiteConfigData);
        }
        #endregion
    }
}
