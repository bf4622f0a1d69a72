/*
 * Probes one load-balancer peer to find out whether its sync service answers, and records the
 * result in a response object that several probes can share. If the address points at the local
 * server, the service is called in-process; otherwise a WCF channel is opened to port 8732 on that
 * server. Success adds the server to RespondingServers. Any exception adds it to
 * NonRespondingServers and writes the exception message to that machine's status in the database.
 * One static lock guards both lists across every worker instance.
 */
using System;
using System.ServiceModel;
using Jallavik.Sync.Common;
using Jallavik.Sync.Framework;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{
    internal class LoadBalancerServerConnectWorker
    {
        /// <summary>
        /// Static, so updates from every worker instance that shares one response object are
        /// serialized.
        /// </summary>
        private static Object _responseSyncLock = new Object();

        /// <summary>
        /// The response must be non-null with both lists created. It is only read and changed here,
        /// never replaced, despite being passed by ref.
        /// </summary>
        internal void DoWork(string server, string database, ref LoadBalancerServerConnectResponse response)
        {
            DebugWriter.MarkMethodEntry(LoadBalanceConstants.LoadBalCategory, MarkMethodEntryConstants.DefaultWriterLevel, false, server, database, response);
            string uri = "http://" + server + ":8732/Jallavik.Sync.Communication/SyncLoadBalanceService2.svc";
            try
            {

                //Make SyncCommunication call on specified endpoint to determine if the endpoint is invokable or not
                if (EnvironmentHelper.IsLocalServerCall(uri))//--- if the server is my local server then no remote connection needed
                {
                    DebugWriter.WriteLine(LoadBalanceConstants.LoadBalCategory, string.Format("Going to: CanConnect() on {0}", server));
                    // The in-process call uses no channel and does not raise the remote-call
                    // performance counter.
                    new SyncLoadBalanceService().CanConnect();
                    DebugWriter.WriteLine(LoadBalanceConstants.LoadBalCategory, "CanConnect() - completed");
                }
                else
                {
                    ChannelManager<SyncLoadBalanceServiceReference.SyncLoadBalanceChannel> channelManager = new ChannelManager<SyncLoadBalanceServiceReference.SyncLoadBalanceChannel>();
                    try
                    {
                        DebugWriter.WriteLine(LoadBalanceConstants.LoadBalCategory, string.Format("Going to: GetChannel() on '{0}'", uri));

                        SyncLoadBalanceServiceReference.SyncLoadBalanceChannel lbClient = channelManager.GetNonStreamedChannel(uri);
                        // The counter is raised once the channel is obtained, so a call that later
                        // fails is still counted.
                        JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                        DebugWriter.WriteLine(LoadBalanceConstants.LoadBalCategory, string.Format("Going to: CanConnect() on {0}", server));
                        lbClient.CanConnect();
                        DebugWriter.WriteLine(LoadBalanceConstants.LoadBalCategory, "CanConnect() - completed");
                    }
                    finally
                    {
                        // The channel is closed whether CanConnect succeeds or throws.
                        channelManager.Close();
                    }
                }
                // The server counts as responding only when no exception happened above.
                lock (_responseSyncLock)
                {
                    // The Contains check keeps the list free of duplicates when the same server is
                    // probed more than once.
                    if (!response.RespondingServers.Contains(server))
                    {
                        response.RespondingServers.Add(server);
                        DebugWriter.WriteLine(LoadBalanceConstants.LoadBalCategory, "Server responded: " + server);
                    }
                }
            }

            catch (EndpointNotFoundException exEndpointNotFound)
            {
                // This branch and the general catch below do the same thing. The status update in
                // the database runs outside the lock, so a slow write does not hold up other
                // workers; if it throws, the exception leaves DoWork after the finally logging.
                ConsoleWriter.WriteLine(exEndpointNotFound);
                lock (_responseSyncLock)
                {
                    //---- server endpoint is not available - log the server
                    if (!response.NonRespondingServers.Contains(server))
                    {
                        response.NonRespondingServers.Add(server);
                        DebugWriter.WriteLine(LoadBalanceConstants.LoadBalCategory, "Server not-responded: " + server);
                    }
                }
                //----  update db
                FileSyncUtils.UpdateLoadBalMachineStatus(database, server, exEndpointNotFound.Message);
            }
            catch (System.Exception xcp)
            {
                ConsoleWriter.WriteLine(xcp);
                lock (_responseSyncLock)
                {
                    //---- server endpoint is not available
                    if (!response.NonRespondingServers.Contains(server))
                    {
                        response.NonRespondingServers.Add(server);
                        DebugWriter.WriteLine(LoadBalanceConstants.LoadBalCategory, "Server not-responded: " + server);
                    }
                }
                //----  update db
                FileSyncUtils.UpdateLoadBalMachineStatus(database, server, xcp.Message);
            }
            finally
            {
                // Runs on every path, so the log shows the shared responder list after each probe,
                // including changes made by other workers.
                DebugWriter.WriteLine(LoadBalanceConstants.LoadBalCategory, string.Format("Completed GetLiveRespondingLBServers() for: {0}, RespondingServers={1}", server, StateExtractor.GetPropertyValues(response.RespondingServers, 3)));
            }
        }
    }
}
