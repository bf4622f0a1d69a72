/*
 * Drives a load-balanced sync for a profile in two strands. The local strand finds responding peer
 * servers and runs a sync against each one. The remote strand hands the request to the remote
 * site's communication service. Configuration decides whether the strands run in parallel or one
 * after the other. Each peer sync runs on its own thread, which is started and joined while a
 * LoadBalancingSyncCompletionChecker watches progress, and servers that fail or do not respond are
 * queued with FailedLoadBalanceSyncHandler. The last started thread, its parameters and one
 * ManualResetEvent sit in fields shared by these paths, and Dispose releases the event.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Threading;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Framework;
using Jallavik.WindowsServices.Common;
using ServiceConfiguration = Jallavik.WindowsServices.Common.ServiceConfiguration;
using System.ServiceModel;

namespace Jallavik.Sync.Communication
{
	/// <summary>
	/// This class is the "go between" between SyncLoadBalanceService and
	/// LoadBalancerSyncThreadWorker's reason for being is to facilitate
	/// any specialization behind the scenes for process when a
	/// multi-core server is involved.
	/// </summary>
	internal class LoadBalancerSyncController : IDisposable
	{
        /// <summary>
        /// Constructor for the class.
        /// </summary>
        /// <param name="service">Parent LoadBalance service.</param>
        internal LoadBalancerSyncController(SyncLoadBalanceService service)
        {
            // Kept so the remote path can raise the server-being-called event before its service
            // call.
            _service = service;
        }

        /// <summary>
        /// Entry method that decides whether or not to execute the sync
        /// (loadbalance) locally or remotely.
        /// </summary>
        internal void ExecuteLoadBalancerSync(LoadBalancerParameters loadBalParams)
        {
            if(LogLevel.Allowed(LogLevel.Levels.Detail))
            {
                DebugWriter.MarkMethodEntry(DebugWriter.LineType.LOADBALANCE, false, loadBalParams);
            }

            try
            {
                // RequestState is created here if missing, because the status writes in both
                // strands and in the catch block read RequestState.StatusInfo.
                if(loadBalParams.Profile.RequestState == null)
                {
                    loadBalParams.Profile.InitializeRequestState();
                }

                System.Action localSyncAction = () =>
                {
                    // The enabled flag is read when the action runs, not when it is built.
                    if (CommonConfig.GetLoadBalancingEnabledFlag())
                    {
                        ExecuteSyncForPeerLBServers(loadBalParams);
                    }
                    else
                    {
                        DebugWriter.WriteLine(DebugWriter.LineType.LOADBALANCE, "Skipping ExecuteSyncForPeerLBServers() as CommonConfig.GetLoadBalancingEnabledFlag() != true");
                    }
                };

                System.Action remoteSyncAction = () =>
                {
                    // Only a profile that is not yet marked remote, and is marked
                    // remote-load-balanced, is forwarded to the remote site. Any other profile is
                    // just logged.
                    if (!loadBalParams.Profile.IsRemoteSite && loadBalParams.Profile.IsRemoteSiteLoadBalanced)
                    {
                        ExecuteSyncForRemoteSitePeerLBServers(loadBalParams);
                    }
                    else
                    {
                        DebugWriter.WriteLine(DebugWriter.LineType.LOADBALANCE, string.Format("SyncParams.IsRemoteSite={0}, SyncParams.IsRemoteSiteLoadBalanced={1}",
                            loadBalParams.Profile.IsRemoteSite, loadBalParams.Profile.IsRemoteSiteLoadBalanced));
                    }
                };

                // In sequential mode the local strand finishes before the remote strand starts. An
                // exception in the local strand then skips the remote strand and lands in the
                // catch below.
                if(CommonConfig.EnableLocalAndRemoteParallelLoadBalancing())
                {
                    WorkParallelizer.ExecuteInParallel(localSyncAction, remoteSyncAction, ThreadPriority.BelowNormal);
                }
                else
                {
                    localSyncAction();
                    remoteSyncAction();
                }
            }
            catch (Exception e)
            {
                // Failures are logged and recorded as a ClientSyncRestarted warning with the
                // exception text; they are not rethrown to the caller.
                ConsoleWriter.WriteLine(e, loadBalParams);

                SyncStatusInfoList.SaveSyncInformation(
                    loadBalParams.Profile,
                    SyncStatusCode.ClientSyncRestarted,
                    loadBalParams.Profile.RequestState.StatusInfo,
                    StatusType.Warning,
                    "",
                    e.ToString());
            }
            finally
            {
                DebugWriter.WriteLine(DebugWriter.LineType.LOADBALANCE, "Completed method execution.");
            }
        }
        
        /// <summary>
        /// Executes a sync for all defined peer LB servers.
        /// 
        /// (if the this machine is NOT the remote site.)
        /// </summary>
        private void ExecuteSyncForPeerLBServers(LoadBalancerParameters loadBalParams)
        {
            if (LogLevel.Allowed(LogLevel.Levels.Detail))
            {
                DebugWriter.MarkMethodEntry(DebugWriter.LineType.LOADBALANCE, false, loadBalParams);
            }

            Jallavik.FileSync.Common.DataConfiguration.SiteDbConfigurationList siteDbConfigList =
                Jallavik.FileSync.Common.SiteDBCommonData.GetInstance().SiteDbConfigList;

            DebugWriter.WriteLine(DebugWriter.LineType.LOADBALANCE, "Executing GetSiteDBSettingsForConnection() logic.");
            Jallavik.FileSync.Common.DataConfiguration.ServiceSpecificConfigData configData;

            // Only a call that starts here for a local site uses the local connection string and
            // site path. A remote-site profile, or a call that itself came from load balancing,
            // uses the remote settings.
            if (loadBalParams.Profile.IsRemoteSite == false && loadBalParams.IsLoadBalancedCall == false)
            {
                configData = Jallavik.FileSync.Common.SiteDBCommonData.GetInstance().SiteDbConfigList.GetSiteDBSettingsForConnection(
                        siteDbConfigList, loadBalParams.Profile.LocalSiteConnString, loadBalParams.Profile.SitePath);
            }
            else
            {
                configData = Jallavik.FileSync.Common.SiteDBCommonData.GetInstance().SiteDbConfigList.GetSiteDBSettingsForConnection(
                        siteDbConfigList, loadBalParams.Profile.RemoteSiteConnString, loadBalParams.Profile.RemoteSitePath);
                // When this machine is the remote server named in the profile, SitePath is pointed
                // at the remote path and the old value is kept in OriginalSitePath. The profile
                // then carries the remote path from here on.
                if (String.Compare(Dns.GetHostName(), loadBalParams.Profile.RemoteServerName, true) == 0)
                {
                    loadBalParams.Profile.OriginalSitePath = loadBalParams.Profile.SitePath;
                    loadBalParams.Profile.SitePath = loadBalParams.Profile.RemoteSitePath;
                }
            }

            LoadBalancerServerConnectChecker connectChecker = new LoadBalancerServerConnectChecker();
            // The machine list is read for the database in the chosen settings, so which peers get
            // checked depends on the local or remote choice above.
            var response = connectChecker.GetLiveRespondingLBServers(
                configData.Database,
                FileSyncUtils.GetLoadBalMachineList(
                configData.Database));
            if(response != null)
            {
                DebugWriter.WriteLine(DebugWriter.LineType.LOADBALANCE,
                    string.Format("Going to: ExecuteSyncForRespondingPeerLBServers(). RespondingServers={0}",
                    StateExtractor.GetPropertyValues(response.RespondingServers, 1)));

                ExecuteSyncForRespondingPeerLBServers(loadBalParams, response, configData);
            }
        }

        /// <summary>
        /// This method sends a work request to every LB server that responded to
        /// the sync request, spawning off a LoadBalancerSyncThreadWorker object for
        /// each.
        /// </summary>
        internal void ExecuteSyncForRespondingPeerLBServers(
            LoadBalancerParameters loadBalParams,
            LoadBalancerServerConnectResponse response,
            Jallavik.FileSync.Common.DataConfiguration.ServiceSpecificConfigData configData,
            int retryCounter = 0)
        {
            if (LogLevel.Allowed(LogLevel.Levels.Detail))
            {
                DebugWriter.MarkMethodEntry(DebugWriter.LineType.LOADBALANCE, false, loadBalParams, response, configData, retryCounter);
            }

            DebugWriter.WriteLine(DebugWriter.LineType.LOADBALANCE, string.Format("RespondingServers={0}",
                StateExtractor.GetPropertyValues(response.RespondingServers, 1)));

            // Technote: These non-responsive servers will be put into the retry queue.
            if (response.NonRespondingServers.Count > 0)
            {
                DebugWriter.WriteLine(DebugWriter.LineType.LOADBALANCE,
                    string.Format("{0} servers were non-responsive: {1}", 
                    response.NonRespondingServers.Count,
                    StateExtractor.GetPropertyValues(response.NonRespondingServers, 1000)));

                // One retry entry holds the whole response, the current retryCounter and this
                // controller. The responding servers are still handled below in this same call.
                FailedLoadBalanceSyncDetail detail = new FailedLoadBalanceSyncDetail()
                {
                    ConfigData = configData,
                    Controller = this,
                    LoadBalParameters = loadBalParams,
                    ConnectResponse = response,
                    RetryCounter = retryCounter
                };
                FailedLoadBalanceSyncHandler.AddToQueue(detail);
            }

            if(response.RespondingServers.Count > 0)
            {
                DebugWriter.WriteLine(DebugWriter.LineType.LOADBALANCE,
                   string.Format("There are '{0}' responding, load balanced peer servers. They are: {1}",
                   response.RespondingServers.Count,
                   StateExtractor.GetPropertyValues(response.RespondingServers, 1000)));

                var actions = new List<System.Action>();

                // Technote: Use a lambda to capture the server name being processed.
                //
                for (int i = 0; i < response.RespondingServers.Count; i++)
                {
                    string server = response.RespondingServers[i];

                    actions.Add(new System.Action(()=>{
                        // Each server's failure is caught inside its own action, so one failing
                        // peer neither stops the others nor escapes to the caller. It is queued as
                        // a retry entry that lists only that server as non-responding.
                        try
                        {
                            ExecuteSyncForPeerLBServer(loadBalParams, server);
                        }
                        catch(Exception e)
                        {
                            ConsoleWriter.WriteLine(e);
                            FailedLoadBalanceSyncDetail tempdetail = new FailedLoadBalanceSyncDetail()
                            {
                                ConfigData = configData,
                                Controller = this,
                                LoadBalParameters = loadBalParams,
                                RetryCounter = retryCounter
                            };
                            tempdetail.ConnectResponse = new LoadBalancerServerConnectResponse();
                            tempdetail.ConnectResponse.NonRespondingServers.Add(server);
                            FailedLoadBalanceSyncHandler.AddToQueue(tempdetail);
                        }
                    }));
                }

                // Parallel mode runs the actions at Lowest priority. Otherwise they run in list
                // order on this thread, and each one blocks until its peer sync thread finishes.
                if(CommonConfig.EnableParallelPeerLoadBalancing())
                {
                    WorkParallelizer.ExecuteInParallel(actions, ThreadPriority.Lowest);
                }
                else
                {
                    for(int i=0; i < actions.Count; i++)
                    {
                        actions[i]();
                    }
                }
            }
            else
            {
                // With no responders, only an informational status is recorded; any non-responders
                // were already queued above.
                SyncStatusInfoList.SaveSyncInformation(
                    loadBalParams.Profile,
                    SyncStatusCode.DebugInformation,
                    loadBalParams.Profile.RequestState.StatusInfo,
                    StatusType.Information,
                    "No responding, load balanced peer servers are available at this time.",
                    "");

                DebugWriter.WriteLine(DebugWriter.LineType.LOADBALANCE,
                    "No responding, load balanced peer servers are available at this time.");
            }
        }

        /// <summary>
        /// Private method which executes LoadBalancedSync for a single LB server.
        /// </summary>
        private void ExecuteSyncForPeerLBServer(LoadBalancerParameters loadBalParams, string server)
        {
            if (LogLevel.Allowed(LogLevel.Levels.Detail))
            {
                DebugWriter.MarkMethodEntry(DebugWriter.LineType.LOADBALANCE, false, loadBalParams, server);
            }

            LoadBalancingSyncCompletionChecker syncChecker = null;
            try
            {
                // The case-insensitive host-name check keeps this machine from syncing with
                // itself.
                if (String.Compare(server, ServiceConfiguration.GetHostName(), true) != 0)
                {
                    // Technote: Since this process runs multi threaded, there's a possibility
                    // that we may step on out own toes, so wait until free.
                    if (_loadBalancedSyncThread != null)
                    {
                        // Polls once a second while the previously started sync thread is running,
                        // waiting or being aborted. The field is shared by all peer actions, so in
                        // parallel mode each waits for the last thread started by any of them.
                        while (_loadBalancedSyncThread.ThreadState == ThreadState.Running ||
                                _loadBalancedSyncThread.ThreadState == ThreadState.WaitSleepJoin ||
                                _loadBalancedSyncThread.ThreadState == ThreadState.AbortRequested)
                        {
                            Thread.Sleep(1000);
                        }
                    }

                    DebugWriter.WriteLine(DebugWriter.LineType.LOADBALANCE, "Performing the LoadBalancedSync() call for: " + server);
                    // Technote: Since this will be an "internal" call with timing
                    // issues in mind, SyncID will not have been wired up yet,
                    // so, upon entry we'll wire it up now.
                    if (loadBalParams.Profile.SyncID == null)
                    {
                        // Falls back to this host's name, so the status entries written below
                        // carry an ID.
                        loadBalParams.Profile.SyncID = ServiceConfiguration.GetHostName();
                    }

                    SyncStatusInfoList.SaveSyncInformation(
                        loadBalParams.Profile,
                        SyncStatusCode.Start,
                        loadBalParams.Profile.RequestState.StatusInfo,
                        StatusType.Synced,
                        "Loadbalancing started for " + server,
                        "");

                    LoadBalancedSyncThreadParams threadParams = new LoadBalancedSyncThreadParams();
                    threadParams.Server = server;
                    threadParams.Parameters = loadBalParams;
                    // Published in a field so ExecuteSyncForRemoteSitePeerLBServers can hand the
                    // current parameters to its own completion checker.
                    _loadBalancedSyncThreadParams = threadParams;

                    LoadBalancerSyncThreadWorker threadWorker = new LoadBalancerSyncThreadWorker(threadParams);
                    Thread syncThread = new Thread(new ThreadStart(threadWorker.Synchronize));
                    syncThread.Priority = ThreadPriority.BelowNormal;
                    // Stored before the thread starts, so the wait loop above in other calls sees
                    // this thread.
                    _loadBalancedSyncThread = syncThread;

                    // The checker receives the thread, its parameters, the shared progress event
                    // and the worker. It starts watching the peer's SiteCommunicationService2
                    // endpoint on port 8732 before the thread is started.
                    syncChecker = new LoadBalancingSyncCompletionChecker(threadParams, syncThread, 
                        _loadBalancingSyncProgressEvent, threadWorker); 
                    syncChecker.CheckRemoteLoadBalancerSyncStatus("http://" + server + ":8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", false, loadBalParams);

                    try
                    {
                        syncThread.Start();
                        // Join blocks this action until Synchronize returns, so the End status
                        // below is written only after the peer sync has finished.
                        syncThread.Join();
                    }
                    finally
                    {
                        // Clears the shared field only if it still holds this call's parameters. A
                        // value stored by another call in the meantime is left in place.
                        Interlocked.CompareExchange(ref _loadBalancedSyncThreadParams, null, threadParams);
                        // We're done, kill the timer.
                        syncChecker.EnsureTimerFires = false;
                    }

                    SyncStatusInfoList.SaveSyncInformation(
                        loadBalParams.Profile,
                        SyncStatusCode.End,
                        loadBalParams.Profile.RequestState.StatusInfo,
                        StatusType.Synced,
                        "Loadbalancing ended for " + server,
                        "");
                }
                else
                {
                    DebugWriter.WriteLine(DebugWriter.LineType.LOADBALANCE, "Skipping the LoadBalancedSync() call for local machine.");
                }
            }
            finally
            {
                // Disposed on every path, including when starting or joining the thread throws.
                if (syncChecker != null)
                {
                    syncChecker.Dispose();
                }
            }
        }

        /// <summary>
        /// Called by ExecuteLoadBalancerSync if we decided this is a 
        /// remote sync request.
        /// </summary>
        private void ExecuteSyncForRemoteSitePeerLBServers(LoadBalancerParameters loadBalParams)
        {
            if (LogLevel.Allowed(LogLevel.Levels.Detail))
            {
                DebugWriter.MarkMethodEntry(DebugWriter.LineType.LOADBALANCE, false, loadBalParams);
            }

            string serverUrl = "";

            // After these two assignments the remote-strand condition in ExecuteLoadBalancerSync
            // is false for this profile object. These changed values are what
            // MakeLoadbalancedSyncCall receives.
            loadBalParams.Profile.IsRemoteSite = true;
            loadBalParams.Profile.IsRemoteSiteLoadBalanced = false;

            // RemoteUrl is replaced with the communication service URL derived from it, and that
            // same URL is used for the checker and for the channel.
            serverUrl = ServerUrlParser.GetSiteCommServiceUrl(loadBalParams.Profile.RemoteUrl);
            loadBalParams.Profile.RemoteUrl = serverUrl;


            // This checker has no worker, and it takes whatever thread and parameters the shared
            // fields hold at this moment.
            LoadBalancingSyncCompletionChecker syncChecker = new LoadBalancingSyncCompletionChecker(_loadBalancedSyncThreadParams, _loadBalancedSyncThread, _loadBalancingSyncProgressEvent, null);
            syncChecker.CheckRemoteLoadBalancerSyncStatus(serverUrl, true, loadBalParams);

            ChannelManager<Jallavik.Sync.Communication.SiteCommunicationServiceReference.ISiteCommunicationChannel> channelManager
                = new ChannelManager<SiteCommunicationServiceReference.ISiteCommunicationChannel>();
            try
            {
                Jallavik.Sync.Communication.SiteCommunicationServiceReference.ISiteCommunicationChannel remoteCoreService =
                    channelManager.GetNonStreamedChannel(serverUrl);

                JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                _service.RaiseServerBeingCalledEvent(remoteCoreService.RemoteAddress, "MakeLoadbalancedSyncCall()", DateTime.UtcNow);

                remoteCoreService.MakeLoadbalancedSyncCall(loadBalParams);

                // The same event was given to the completion checker, and this thread blocks until
                // it is set. The reset is needed because a ManualResetEvent stays signalled until
                // Reset, which would let the next wait pass at once.
                _loadBalancingSyncProgressEvent.WaitOne();
                _loadBalancingSyncProgressEvent.Reset();
            }
            finally
            {
                // Cleanup runs even when getting the channel or the call throws: the checker's
                // timer is stopped, the channel closed and the checker disposed, in that order.
                syncChecker.EnsureTimerFires = false;
                channelManager.Close();
                syncChecker.Dispose();
            }
        }

        /// <summary>
        /// Implement the IDisposable interface.
        /// </summary>
        public void Dispose()
        {
            // Only the event is released here; the thread fields are left as they are.
            if (_loadBalancingSyncProgressEvent != null)
            {
                _loadBalancingSyncProgressEvent.Dispose();
            }
        }

        private SyncLoadBalanceService _service;
        /// <summary>
        /// The last sync thread started by ExecuteSyncForPeerLBServer, read by its wait loop.
        /// </summary>
        private Thread _loadBalancedSyncThread;
        /// <summary>
        /// Starts unsignalled, so the first WaitOne blocks until the event is set.
        /// </summary>
        private ManualResetEvent _loadBalancingSyncProgressEvent = new ManualResetEvent(false);
        /// <summary>
        /// Parameters of the peer sync in progress. Set to null when that sync ends, unless another
        /// call has stored its own in the meantime.
        /// </summary>
        private LoadBalancedSyncThreadParams _loadBalancedSyncThreadParams;
    }
}
