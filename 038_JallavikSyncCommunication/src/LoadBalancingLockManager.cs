/*
 * Decides whether a request to disable load balancing must wait before it proceeds, and answers
 * whether anyone is syncing the same folders locally or on a remote server.
 * LoadBalanceOperationController calls ProtectSetLibraryLoadBalancingFromReEntrancy while holding
 * its own lock. Under a second lock, that method lets through clients that are already mid-stop or
 * already have a stop record. All other disable calls poll once a second until no request is
 * flagged in progress and no client has stopped everything. The polled values are set and reset by
 * the controller.
 */
using Jallavik.FileSync.Common;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Jallavik.Sync.Communication
{
    internal static class LoadBalancingLockManager
    {
        #region Private Variables and Fields

        /// <summary>
        /// Serialises the check-and-wait sequence for disable requests.
        /// </summary>
        private static object _protectSetLibraryLoadBalancingFromReEntrancySyncLock = new object();
        private static NonVerboseWriter _setLibraryLoadBalancingWaitWriter = NonVerboseWriter.GetNewInstance(1, WriterType.Notification);
        private static NonVerboseWriter _setLibraryLoadBalancingWriter = NonVerboseWriter.GetNewInstance(1, WriterType.Notification);

        #endregion


        #region Protect Load Balancing Functionality From ReEntrancy

        internal static void ProtectSetLibraryLoadBalancingFromReEntrancy(bool enable, string clientName, LoadBalancingProfile profile)
        {
            if (LogLevel.Allowed(3))
                DebugWriter.MarkMethodEntry(WriterCategories.loadbalance, 3, false, 18, enable, clientName, profile);

            // Only disable requests can be held back; an enable returns at once.
            if (enable)
                return;

            lock (_protectSetLibraryLoadBalancingFromReEntrancySyncLock)
            {
                // A client that is already stopping or already stopped is let through; otherwise a
                // client that had stopped everything would wait on its own flag.
                if (AllowToMoveForwardSkippingFurtherChecks(clientName, profile))
                    return;

                WaitIfAnotherCallInProgress(clientName); //If this fails - this timeout will cause wsHttpBinding1 Client to not get a response from Load Balancer Server causing exception on wsHttpBinding1 Client.

                WaitIfLoadBalancingAlreadyStoppedForClient(enable, clientName);//If this fails - this timeout will cause wsHttpBinding1 Client to not get a response from Load Balancer Server causing exception on wsHttpBinding1 Client.
            }
        }

        /// <summary>
        /// Returns true when the client is the one inside the controller's locked section or
        /// already has a stop record, and either the request has no profile or the record holds a
        /// profile that matches it by server names and site paths. For example, if client A's
        /// record holds P, a request from A for P passes, while a request from A for an unmatched Q
        /// returns false and goes on to the waits.
        /// </summary>
        private static bool AllowToMoveForwardSkippingFurtherChecks(string clientName, LoadBalancingProfile profile)
        {
            try
            {
                lock (LoadBalancerVariables.ClientLoadBalancerStopDetailsLookUpSyncLock)
                {
                    //Nonprofile specific call - if this client is inside setting loadbalance Low -
                    //Or this client already set loadbalance low previously.
                    if ((clientName == LoadBalanceOperationController.ClientWithinSetLibraryLoadBalancing) ||
                        (LoadBalancerVariables.ClientLoadBalancerStopDetailsLookUp.ContainsKey(clientName)))
                    {
                        if (profile == null)
                        {
                            DebugWriter.WriteLine(WriterCategories.loadbalance, string.Format("Allowing the call from client '{0}' to go ahead.", clientName));
                            return true;
                        }

                        if (LoadBalancerVariables.ClientLoadBalancerStopDetailsLookUp.ContainsKey(clientName))
                        {
                            if (LoadBalancerVariables.ClientLoadBalancerStopDetailsLookUp[clientName].Profiles.Exists(p => SyncProfileLBMatcher.ServerNamesAndSitePathsMatchedForLB(p, profile)))
                            {
                                DebugWriter.WriteLine(WriterCategories.loadbalance, string.Format("Allowing the call from client '{0}' to go ahead.", clientName));
                                return true;
                            }
                        }
                    }
                }
            }
            catch (KeyNotFoundException ex)
            {
                ConsoleWriter.WriteLine(ex);
                //Due To Race Condition - key lookup exceptions may occur - don't propogate exception.
                return false;
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                throw;
            }

            return false;
        }

        private static void WaitIfLoadBalancingAlreadyStoppedForClient(bool enable, string clientName)
        {
            int iterateCountForMaxOfFourMinutes = 0;

            // Reached only with enable false, so the loop runs while some client has stopped
            // everything.
            while (!enable && LoadBalanceOperationController.AllLoadBalancingAlreadyStoppedForSomeClient)
            {
                // Integer division first makes this true on the 300th pass (300 / 60 = 5, which is
                // more than 4), after about 300 one-second sleeps. Even then the loop gives up
                // only if neither an orchestrator sync nor a server sync is running; otherwise it
                // keeps polling.
                if ((iterateCountForMaxOfFourMinutes / 60) > 4 && !ServiceSyncStatus.SyncOrchestratorSyncInProgress && !ServiceSyncStatus.CurrentlySyncingWithServer)
                {
                    DebugWriter.WriteLine(WriterCategories.loadbalance, string.Format("'{0}' call going forward as 4 minutes have elapsed and no sync orchestrator sync OR remote server sync is in progress for different profiles within client '{1}'.", clientName, GetClientsForWhichLoadBalancingStopped()));
                    break;
                }

                _setLibraryLoadBalancingWriter.WriteLine(WriterCategories.loadbalance, string.Format("'{0}' call waiting as loadbalancer stopped for different profiles within client '{1}'.", clientName, GetClientsForWhichLoadBalancingStopped()), 2);
                System.Threading.Thread.Sleep(1000);

                iterateCountForMaxOfFourMinutes++;
            }
        }

        /// <summary>
        /// Polls once a second, with no time limit, until no request is flagged in progress.
        /// </summary>
        private static void WaitIfAnotherCallInProgress(string clientName)
        {
            while (ServiceSyncStatus.CurrentlySettingLibraryLoadBalancing)
            {
                _setLibraryLoadBalancingWaitWriter.WriteLine(WriterCategories.loadbalance, string.Format("'{0}' call waiting in Queue as another call already in progress, executing call for {1}.", clientName, LoadBalanceOperationController.ClientWithinSetLibraryLoadBalancing), 2);
                System.Threading.Thread.Sleep(1000);
            }
        }

        /// <summary>
        /// Builds a comma-separated list of the clients in the stop lookup for wait messages, e.g.
        /// "A, B"; it is empty when no client is recorded.
        /// </summary>
        private static string GetClientsForWhichLoadBalancingStopped()
        {
            var returnValue = new StringBuilder();

            lock (LoadBalancerVariables.ClientLoadBalancerStopDetailsLookUpSyncLock)
            {
                foreach (var kv in LoadBalancerVariables.ClientLoadBalancerStopDetailsLookUp)
                {
                    if (returnValue.Length == 0)
                    {
                        returnValue.Append(kv.Key);
                    }
                    else
                    {
                        returnValue.Append(", " + kv.Key);
                    }
                }
            }

            return returnValue.ToString();
        }
        #endregion

        /// <summary>
        /// Checks only this server's state, through LoadBalancerVariables.
        /// </summary>
        public static bool IsAnybodySyncingSameSetOfFoldersLocally(bool enable, string clientName, LoadBalancingProfile profile)
        {
            return LoadBalancerVariables.IsAnybodySyncingSameSetOfFolders(enable, clientName, profile);
        }

        /// <summary>
        /// Checks this server first and returns true with no remote call when the folders are busy
        /// here. Otherwise it asks the named remote server through its site communication service
        /// at a fixed port, passing the same three arguments; a result with no value counts as
        /// false.
        /// </summary>
        public static bool IsAnybodySyncingSameSetOfFoldersAnywhere(bool enable, string clientName, LoadBalancingProfile profile, string remoteServerName)
        {
            bool returnValue = LoadBalancerVariables.IsAnybodySyncingSameSetOfFolders(enable, clientName, profile);
            if (returnValue)
                return true;

            string serviceEndPointAddress = string.Format(@"http://{0}:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc"
                , remoteServerName);

            var actionResultOnRemote = RemotePeerCallHelper.GetResultFromRemoteSiteCommService<ActionResultBoolean>("IsAnybodySyncingSameSetOfFoldersOnRemoteServer", new object[] { enable, clientName, profile }
                , serviceEndPointAddress);

            if (actionResultOnRemote.ReturnValue.HasValue)
                return actionResultOnRemote.ReturnValue.Value;

            return false;
        }
    }
}
