/*
 * Finds which peer load-balancing servers answer for a database and returns them in a
 * LoadBalancerServerConnectResponse. The configured peer check behaviour picks one of three paths:
 * a sequential check of each peer, a shortcut that treats every listed server as responding, or a
 * parallel check. In the parallel check one task runs per peer and this method polls them for
 * completion. In both checking paths the local host is skipped by a case-insensitive name compare.
 * Each LoadBalancerServerConnectWorker writes into the single response object passed to it by ref.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Jallavik.FileSync.Common;
using Jallavik.WindowsServices.Common;

namespace Jallavik.Sync.Communication
{
	/// <summary>
	/// Reviews the sites within the load balance group to determine if a site is reachable using the current profile.
	/// </summary>
	internal class LoadBalancerServerConnectChecker
	{
        /// <summary>
        /// Every return hands back the response created below, so callers get a non-null object
        /// even when no server was checked.
        /// </summary>
        internal LoadBalancerServerConnectResponse GetLiveRespondingLBServers(string database, List<String> servers)
        {
            DebugWriter.MarkMethodEntry(DebugWriter.LineType.LOADBALANCE, false, database, servers);
            LoadBalancerServerConnectResponse 
                response = new LoadBalancerServerConnectResponse();

            DebugWriter.WriteLine(DebugWriter.LineType.LOADBALANCE, string.Format("LBPeerConnectCheckBehavior={0}", CommonConfig.LBPeerConnectCheckBehavior()));

            // Quick mode: check each peer server one after the other, skipping the local machine.
            if (CommonConfig.LBPeerConnectCheckBehavior() == LBPeerConnectCheckBehaviorType.NO_PING_AND_NO_EXTERNAL_CALLS_LB)
            {
                // The count is read once before the loop, and Count is read unconditionally, so
                // servers must not be null on this path.
                int serversCount = servers.Count;
                for(int i= 0; i < serversCount; i++)
                {
                    string server = servers[i];
                    LoadBalancerServerConnectWorker worker;
                    // The compare ignores case, so an entry "HOST1" matching the host name "host1"
                    // is not checked.
                    if (String.Compare(server, ServiceConfiguration.GetHostName(), true) != 0)
                    {

                        worker = new LoadBalancerServerConnectWorker();
                        worker.DoWork(server, database, ref response);

                    }
                }
                DebugWriter.WriteLine(DebugWriter.LineType.LOADBALANCE, string.Format("RespondingServers={0}",
                    StateExtractor.GetPropertyValues(response.RespondingServers, 3)), LogLevel.Levels.Detail);
                return response;
            }

            // Special mode for fast execution or troubleshooting: every server is treated as responding.
            if (CommonConfig.LBPeerConnectCheckBehavior() == LBPeerConnectCheckBehaviorType.NO_PING_BUT_ACTUAL_LB_WILL_HAPPEN)
            {
                // A null list returns the empty response. An empty list falls through to the
                // parallel path below, which then reads servers.Count on the same list.
                if (servers != null)
                {
                    if(servers.Count > 0)
                    {
                        // Entries are copied as given, including one naming the local machine,
                        // because no host-name filter runs on this path.
                        response.RespondingServers.AddRange(servers.ToArray());
                        DebugWriter.WriteLine(DebugWriter.LineType.LOADBALANCE, string.Format("RespondingServers={0}",
                            StateExtractor.GetPropertyValues(response.RespondingServers, 3)), LogLevel.Levels.Detail);
                        return response;
                    }
                }
                else
                {
                    return response;
                }
            }

            var actions = new List<System.Action>();

            // Technote: Use a lambda to capture the server name being processed.
            //
            for (int i = 0; i < servers.Count; i++)
            {
                // A fresh local on each iteration, so each lambda captures its own server and its
                // own worker rather than shared loop state.
                string server = servers[i];
                if (String.Compare(server, ServiceConfiguration.GetHostName(), true) != 0)
                {
                    LoadBalancerServerConnectWorker worker = new LoadBalancerServerConnectWorker();

                    System.Action action = () =>
                    {
                        // Every action passes the same captured response by ref, so all workers
                        // add their results to one shared object.
                        worker.DoWork(server, database, ref response);
                    };

                    actions.Add(action);
                }
            }

            List<Task> tasks = TaskParallelizer.ExecuteInParallelAsync(actions,
                TaskCreationOptions.PreferFairness, true);
            
            // A null task list is treated as nothing to wait for, and the response is returned as
            // it stands.
            if (tasks == null)
            {
                DebugWriter.WriteLine(DebugWriter.LineType.LOADBALANCE, string.Format("RespondingServers={0}",
                    StateExtractor.GetPropertyValues(response.RespondingServers, 3)), LogLevel.Levels.Detail);
                return response;
            }

            DebugWriter.WriteLine(DebugWriter.LineType.LOADBALANCE, string.Format("Sleeping {0} seconds per LB server.",
                CommonConfig.LBServerConnectTimeoutSecs()), LogLevel.Levels.Detail);

            // Polls at most once per task, sleeping the configured timeout between checks. With 3
            // tasks and a 5-second timeout it waits up to 15 seconds, and leaves early once every
            // task reports IsCompleted. The response is returned after that even if some tasks are
            // still open.
            for (int i = 0; i < tasks.Count; i++)
            {
                var open = tasks.Where(p => !(p.IsCompleted)).Count();
                if(open == 0)
                {
                    break;
                }
                Thread.Sleep(1000 * CommonConfig.LBServerConnectTimeoutSecs());
            }

            DebugWriter.WriteLine(DebugWriter.LineType.LOADBALANCE, string.Format("RespondingServers={0}",
                StateExtractor.GetPropertyValues(response.RespondingServers, 3)), LogLevel.Levels.Detail);

            return response;
        }
	}
}
