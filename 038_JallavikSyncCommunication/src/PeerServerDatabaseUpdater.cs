using System;
using Jallavik.FileSync.Common;

using Jallavik.Sync.Communication.SiteCommunicationServiceReference;
using Jallavik.Sync.SyncServices;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// Allows updates to remote database table (serverinfo)
    /// </summary>
    internal class PeerServerDatabaseUpdater
    {
        #region UpdateRemoteServerDBMaxId

        /// <summary>
        /// Update the remote servers info database table.
        /// </summary>
        /// <param name="remoteServerInfo"></param>
        /// <param name="info"></param>
        /// <param name="virtualRemoteServerInfo"></param>
        /// <param name="basicProfile"></param>
        internal void UpdateRemoteServerDBMaxId(BasicSyncProfile basicProfile, SyncServerInfo remoteServerInfo,
            SyncServerInfo info, SyncServerInfo virtualRemoteServerInfo)
        {
            remoteServerInfo.MaxId = info.MaxId;

            if (virtualRemoteServerInfo != null)
            {
                virtualRemoteServerInfo.MaxId = remoteServerInfo.MaxId;

            }

            //
            // Permits various identifier of the local server to be dispatched to the remote for use in the remote server's serverinfo table.
            SyncServerInfo localServerInfo = remoteServerInfo.Clone() as SyncServerInfo;

            localServerInfo.ServerUrl = ServerUrlParser.GetSiteCommServiceUrl(basicProfile.RemoteUrl);
            localServerInfo.ConnectionInfo = basicProfile.RemoteSiteConnString;
            localServerInfo.SitePath = basicProfile.RemoteSitePath;

            UpdateServerInfoInDB(localServerInfo, false, basicProfile);
        }

        internal void UpdateServerInfoInDB(SyncServerInfo info, bool localCall, BasicSyncProfile basicProfile)
        {
            // A local call needs RequestId to have a value, otherwise .Value throws
            // InvalidOperationException.
            if (localCall)
            {
                new SiteCommunicationService().UpdateServerInfo(basicProfile.RequestId.Value, info);
            }
            // This is for updating the remote serverinfo record.
            // Verify that the remote server URL is not null for the local server's identifier.
            else if (!string.IsNullOrEmpty(info.RemoteServerUrl))
            {
                UpdateServerInfoInRemoteDB(info, basicProfile);
            }


            if (!localCall && string.IsNullOrEmpty(info.RemoteServerUrl))
            {
                DebugWriter.WriteLine(SubArea.ServerInfo, "Skipped calling UpdateServerInfo() on remote server because the remote server URl was not found in: " + StateExtractor.GetPropertyValues(info, 1000, 1));
            }
        }

        /// <summary>
        /// Wrapper for calling UpdateServerInfo
        /// </summary>
        /// <param name="info">The info.</param>
        private void UpdateServerInfoInRemoteDB(SyncServerInfo info, BasicSyncProfile basicProfile)
        {
            // When the server names match, the update runs synchronously. Otherwise it runs on a
            // delegate BeginInvoke, which .NET Framework supports and .NET Core does not.
            if (String.Compare(basicProfile.RemoteServerName, info.RemoteServerName, StringComparison.CurrentCultureIgnoreCase) == 0)
            {
                InternalUpdateServerInfoInRemoteDB(basicProfile.RequestId.Value, info);
            }
            else
            {
                PeerServerDatabaseUpdater serverDBUpdater = new PeerServerDatabaseUpdater();
                
                Action<Guid,SyncServerInfo> action = new Action<Guid, SyncServerInfo>(serverDBUpdater.InternalUpdateServerInfoInRemoteDB);

                // The asynchronous update is not awaited, so this method returns before the remote
                // server has been updated.
                action.BeginInvoke(basicProfile.RequestId.Value, info, new AsyncCallback(serverDBUpdater.InternalUpdateServerInfoInRemoteDBCallback),null);
            }
        }

        /// <summary>
        /// Pass-through to the remote server for updating the remote backend serverinfo data.
        /// </summary>
        /// <param name="info">The info.</param>
        internal void InternalUpdateServerInfoInRemoteDB(Guid requestId, SyncServerInfo info)
        {
            ChannelManager<ISiteCommunicationChannel> channelManager =
                new ChannelManager<ISiteCommunicationChannel>();
            try
            {
                ISiteCommunicationChannel serverCommService =
                    channelManager.GetNonStreamedChannel(info.RemoteServerUrl);
                DebugWriter.WriteLine(SubArea.ServerInfo,
                    $"Calling UpdateServerInfo() on server url: {info.ServerUrl}, with info: {StateExtractor.GetPropertyValues(info, 1000, 1)}");
                JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                serverCommService.UpdateServerInfo(requestId, info);
            }
            finally
            {
                // The channel is closed even when the remote call throws.
                channelManager.Close();
            }
        }

        internal void InternalUpdateServerInfoInRemoteDBCallback(IAsyncResult result)
        {
            System.Runtime.Remoting.Messaging.AsyncResult ar = (System.Runtime.Remoting.Messaging.AsyncResult)result;
            if (ar.AsyncDelegate != null)
            {
                Action<Guid, SyncServerInfo> action = (Action<Guid, SyncServerInfo>) ar.AsyncDelegate;
             
                    //
                    // This lets the parent thread to finish, whether or not, the async method completes.
                    //
                    try
                    {
                        action.EndInvoke(result);
                    }
                    catch (Exception ex)
                    {
                        DebugWriter.WriteLine(SubArea.ServerInfo, "UpdateServerInfo() on remote server failed: " + ex);
                    }

                
            }
        }

        #endregion UpdateRemoteServerDBMaxId

    }
}
