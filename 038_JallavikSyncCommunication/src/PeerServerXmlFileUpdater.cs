/*
 * Sends a single server info record to a remote peer's site communication service so that the peer
 * can update its own server list. UpdateXMLFileOnRemoteServer works out the peer's service URL and
 * finds the matching record in the supplied list. If no matching record exists, it asks the peer
 * for its server info and builds one from the remote side's point of view. It then calls
 * UpdateServerInfoList. The first method completes an asynchronous delegate call made with that
 * same signature.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Communication.SiteCommunicationServiceReference;
using Jallavik.WindowsServices.Common;

namespace Jallavik.Sync.Communication
{
    internal class PeerServerXmlFileUpdater
    {
        /// <summary>
        /// Used as the completion callback of an asynchronous delegate invocation. The cast to
        /// AsyncResult gives access to the delegate that was invoked.
        /// </summary>
        internal void UpdateXMLFileOnRemoteServerCallback(IAsyncResult result)
        {
            var syncResult = (System.Runtime.Remoting.Messaging.AsyncResult)result;
            if (syncResult.AsyncDelegate != null)
            {
                // The cast only succeeds when the invoked delegate is an Action of Guid,
                // SyncServerInfo and a list of SyncServerInfo, the same shape as
                // UpdateXMLFileOnRemoteServer.
                var caller = (Action<Guid, SyncServerInfo, List<SyncServerInfo>>)syncResult.AsyncDelegate;
                // EndInvoke completes the asynchronous call and releases its resources; any
                // exception the invoked method let escape would be rethrown here.
                caller.EndInvoke(result);
            }
        }

        internal void UpdateXMLFileOnRemoteServer(
            Guid requestId,
            SyncServerInfo info,
            List<SyncServerInfo> remoteCallParams)
        {
            // Any channel this manager opens is closed in the finally block, including on the
            // early return when no URL is known.
            var channelManager = new ChannelManager<ISiteCommunicationChannel>();
            ISiteCommunicationChannel siteComClient = null;
            string syncSiteComServiceUrl = null;

            try
            {
                // extract this server's site comm. services URL
                syncSiteComServiceUrl = ServerUrlParser.GetSiteCommServiceUrl(info.RemoteServerUrl);

                // this just excludes the current server
                var matchingServerRecord =
                    remoteCallParams.Where(p => ConnStringHelper.AreEqual(p.ConnectionInfo, info.RemoteConnectionInfo))
                        .FirstOrDefault();

                // A missing URL on info is recovered from the matching record's ServerUrl, and
                // info itself is updated with it. Without a matching record the URL stays empty.
                if (string.IsNullOrEmpty(syncSiteComServiceUrl) && matchingServerRecord != null)
                {
                    // looks like we did not catch this earlier in case of bulk sync.  since we already have
                    // a matching record, we will use this data to update the record on the 
                    // remote server
                    info.RemoteServerUrl = matchingServerRecord.ServerUrl;
                    syncSiteComServiceUrl = ServerUrlParser.GetSiteCommServiceUrl(info.RemoteServerUrl);
                }
                
                // The channel is opened only once a service URL is known. Otherwise the info
                // object's properties are logged and the method returns before any remote call.
                if (!string.IsNullOrEmpty(syncSiteComServiceUrl))
                {
                    siteComClient = channelManager.GetNonStreamedChannel(syncSiteComServiceUrl);
                }
                else
                {
                    DebugWriter.WriteLine(
                        @"serverinfo",
                        @"Skipping the server update call for the XML file, because RemoteServerUrl is absent in: " 
                        + StateExtractor.GetPropertyValues(
                            info,
                            1000,
                            1));
                    return;
                }

                // if the information we need to update does not exist in the site info table on the remote server, we will recreate it first
                if (matchingServerRecord == null)
                {
                    // Only reached with a live channel. This can add a record to remoteCallParams
                    // and may still return null, in which case no update is sent.
                    matchingServerRecord = this.RecreateRemoteServerInfoRecord(
                        syncSiteComServiceUrl,
                        siteComClient,
                        remoteCallParams,
                        info);
                }

                // proceed with the remote call if records are found                
                if (matchingServerRecord != null)
                {
                    // Only the one matching record is sent, and the same one-element array is
                    // passed as both array arguments of the call.
                    var syncServerInfos = new[] { matchingServerRecord };
                    DebugWriter.WriteLine(
                        "serverinfo",
                        $"Calling UpdateServerInfoList() on server url: {syncSiteComServiceUrl}");
                    JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                    // Sends this side's connection info and the remote connection info along with
                    // the request ID and the record.
                    siteComClient.UpdateServerInfoList(
                        requestId,
                        syncServerInfos,
                        info.ConnectionInfo,
                        info.RemoteConnectionInfo,
                        syncServerInfos);
                }
            }
            catch (Exception ex)
            {
                // All failures, including a malformed URL or remote call errors, are written to
                // the console rather than thrown, so the async callback's EndInvoke completes
                // normally.
                ConsoleWriter.WriteLine(@"serverinfo", ex.ToString());
            }
            finally
            {
                channelManager.Close();
            }
        }

        /// <summary>
        /// Fetches the peer's own server info and rewrites it into a record for the remote side,
        /// then appends it to the caller's list. The result is a fresh lookup in that list.
        /// </summary>
        private SyncServerInfo RecreateRemoteServerInfoRecord(
            string siteUrl,
            ISiteCommunicationChannel siteComClient,
            List<SyncServerInfo> remoteCallParams,
            SyncServerInfo info)
        {
            SyncServerInfo matchingRemoteServerRecord = null;
            
            // Constructing a Uri throws UriFormatException for a malformed URL, which stops the
            // method before any remote call is made.
            new Uri(siteUrl);
            // get server info
            JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
            // Asks the peer for its server info, identifying this host by name and requesting the
            // Upload direction for the remote site address.
            var remoteConnection = siteComClient.GetServerInfoSecured(
                ServiceConfiguration.GetHostName(),
                info.RemoteConnectionInfo,
                isLocal: false,
                direction: SyncDirection.Upload,
                sitePath: info.RemoteSiteAddress);
            // A null reply adds nothing, so the lookup below finds nothing and the caller skips
            // the update.
            if (remoteConnection != null)
            {
                // create the server info object
                remoteConnection.Decrypt(ServiceConfiguration.GetHostName());
                remoteConnection.MaxId = info.MaxId;
                remoteConnection.AmIUpdated = true;
                remoteConnection.RemoteServerName = ServiceConfiguration.GetHostName();
                remoteConnection.IsMultisiteStaged = info.IsMultisiteStaged;
                // Local and remote fields are swapped: ConnectionInfo and SitePath take the remote
                // values, while RemoteConnectionInfo and RemoteSiteAddress take this side's
                // values. The record therefore describes the link from the peer's point of view.
                remoteConnection.ConnectionInfo = info.RemoteConnectionInfo;
                remoteConnection.SitePath = info.RemoteSiteAddress;
                remoteConnection.RelationshipToken = info.RelationshipToken;
                remoteConnection.RemoteSiteAddress = info.SitePath;
                remoteConnection.RemoteConnectionInfo = info.ConnectionInfo;
                // Every occurrence of info.SiteAddress in info.ServerUrl is replaced by this
                // host's name. For example, a ServerUrl containing a1 with SiteAddress a1 on host
                // h1 becomes the same URL with h1, which is then reduced to a site communication
                // service URL.
                remoteConnection.RemoteServerUrl =
                    ServerUrlParser.GetSiteCommServiceUrl(
                        info.ServerUrl.Replace(info.SiteAddress, ServiceConfiguration.GetHostName()));
                remoteConnection.ServerUrl = ServerUrlParser.GetSiteCommServiceUrl(info.ServerUrl);
                // This mutates the list the caller passed in, so the new record stays there for
                // the rest of the caller's work.
                remoteCallParams.Add(remoteConnection);
            }
            
            // this just excludes the current server
            matchingRemoteServerRecord =
                remoteCallParams.Where(
                    p =>
                    ConnStringHelper.AreEqual(p.ConnectionInfo, info.RemoteConnectionInfo))
                    .FirstOrDefault();
            // The newly added record has ConnectionInfo set to info.RemoteConnectionInfo, so this
            // lookup can now find it; the result is null if nothing was added.
            return matchingRemoteServerRecord;
        }
    }
}
