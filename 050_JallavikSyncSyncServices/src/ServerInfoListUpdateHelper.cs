/*
 * Keeps the current server's server-info rows and a remote site's list in step, and pushes updated
 * rows to other servers' load balance service. Its steps fill missing fields on the virtual
 * current-server row, find rows related to it directly and then distantly, and stamp those rows
 * with its MaxId and IsSyncRunning = false. They also merge the current server's rows into the
 * remote list and send a row to a remote UpdateServerInfoList, either directly or on a thread-pool
 * delegate. A static exception cache keyed by URL and connection strings makes a call whose key
 * has a cached failure return without contacting the server.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Remoting.Messaging;
using Jallavik.FileSync.Common;
using Jallavik.Sync.SyncServices.SyncLoadBalanceServiceReference;
using Jallavik.Sync.Entities;

namespace Jallavik.Sync.SyncServices
{
    public static class ServerInfoListUpdateHelper
    {
        #region members

        /// <summary>
        /// Shared by all callers; maps a call key to the exception its last remote call threw.
        /// </summary>
        private static DataCacheHelper<string, Exception> _updateRemoteServerInfoListExceptionCacheHelper =
            new DataCacheHelper<string, Exception>(1);

        #endregion

        public enum MissingInfoUpdateStatus
        {
            UpdatedSuccessfully,
            UpdateNotRequired,
            InfoMissingAndNotUpdateable
        }

        /// <summary>
        /// Reports one of three outcomes: nothing missing, missing and filled from a remote row, or
        /// missing with no remote row able to supply it.
        /// </summary>
        public static MissingInfoUpdateStatus
            UpdateMissingInfoIfPossible(SyncServerInfo virtualCurrentServerInfo,
            SyncServerInfoList remoteSiteServerInfoList)
        {
            if (!virtualCurrentServerInfo.InformationIsMissing())
            {
                return MissingInfoUpdateStatus.UpdateNotRequired;
            }

            SyncServerInfo missingInfoFixEntry = virtualCurrentServerInfo.GetRowForMissingInfoUpdate(remoteSiteServerInfoList);

            if (missingInfoFixEntry == null)
            {
                return MissingInfoUpdateStatus.InfoMissingAndNotUpdateable;
            }

            virtualCurrentServerInfo.SetMissingInfo(missingInfoFixEntry);

            return MissingInfoUpdateStatus.UpdatedSuccessfully;
        }

        /// <summary>
        /// For each current-server row, drops every remote row whose ConnectionInfo and
        /// RemoteConnectionInfo both match it, then appends the current row. The current row
        /// therefore replaces its counterparts, or is added when none exist, and
        /// remoteSiteServerInfoList is modified in place.
        /// </summary>
        public static void ReplaceAnalogousRowsInXmlFileWithRemoteRows(List<SyncServerInfo> currentServerVirtualInfoList,
            SyncServerInfoList remoteSiteServerInfoList)
        {
            foreach (SyncServerInfo info in currentServerVirtualInfoList)
            {
                remoteSiteServerInfoList.RemoveAll(p => ConnStringHelper.AreEqual(p.ConnectionInfo, info.ConnectionInfo)
                    && ConnStringHelper.AreEqual(p.RemoteConnectionInfo, info.RemoteConnectionInfo));

                remoteSiteServerInfoList.Add(info);
            }

            DebugWriter.WriteLine(LogArea.ServerInfo, "Added to/ updated remoteSiteServerInfoList to include those items from currentServerVirtualInfoList which don't exist in it, or have entries in currentServerVirtualInfoList.");
        }

        /// <summary>
        /// Stamps each row found by GetRelatedRows with the virtual row's MaxId and clears
        /// IsSyncRunning, then returns that same list.
        /// </summary>
        public static List<SyncServerInfo> GetUpdatedRowsRelatedToVirtualCurrentServerInfo(
            SyncServerInfoList remoteSiteServerInfoList,
            SyncServerInfo virtualCurrentServerInfo)
        {
            var maxIdUpdated = false;
            List<SyncServerInfo> rowsRelatedToVirtualCurrentServerInfo
                = ServerInfoRelationshipFinder.GetRelatedRows(remoteSiteServerInfoList, virtualCurrentServerInfo);

            for (int i = 0; i < rowsRelatedToVirtualCurrentServerInfo.Count; i++)
            {
                SetPropertiesForRelatedRows(
                    rowsRelatedToVirtualCurrentServerInfo[i],
                    virtualCurrentServerInfo);

                // Becomes true on the first iteration, so the log line below is written only when
                // at least one related row was found.
                maxIdUpdated = true;
            }


            if (maxIdUpdated)
            {
                DebugWriter.WriteLine(LogArea.ServerInfo, "Updated max id in related records.");
            }
            return rowsRelatedToVirtualCurrentServerInfo;
        }

        static void SetPropertiesForRelatedRows(SyncServerInfo relatedInfo, SyncServerInfo virtualCurrentServerInfo)
        {
            relatedInfo.IsSyncRunning = false;
            relatedInfo.MaxId = virtualCurrentServerInfo.MaxId;
        }

        /// <summary>
        /// GetDistantlyRelatedRows fills distinctRows as a side effect. Those rows are appended to
        /// currentServerVirtualInfoListCopy, and AllRelatedRows is stamped like the direct
        /// relatives and returned.
        /// </summary>
        public static List<SyncServerInfo> UpdateRowsDistantlyRelatedToVirtualCurrentServerInfo(
            List<SyncServerInfo> rowsRelatedToVirtualCurrentServerInfo,
            SyncServerInfoList remoteSiteServerInfoList,
            List<SyncServerInfo> currentServerVirtualInfoListCopy,
            SyncServerInfo virtualCurrentServerInfo)
        {
            var distinctRows = new List<SyncServerInfo>();
            var distantlyRelatedRowInfo = ServerInfoRelationshipFinder.GetDistantlyRelatedRows(
                      rowsRelatedToVirtualCurrentServerInfo,
                      distinctRows,
                      remoteSiteServerInfoList,
                      virtualCurrentServerInfo);

            bool maxIdUpdated = false;

            // The copy grows as rows are added, so two entries in distinctRows with the same DB
            // relationship are added only once.
            for (int i = 0; i < distinctRows.Count; i++)
            {
                if (!SyncServerInfo.ContainsSameDBRelationshipItem(currentServerVirtualInfoListCopy, distinctRows[i]))
                {
                    currentServerVirtualInfoListCopy.Add(distinctRows[i]);
                }
            }

            for (int i = 0; i < distantlyRelatedRowInfo.AllRelatedRows.Count; i++)
            {
                SetPropertiesForRelatedRows(
                    distantlyRelatedRowInfo.AllRelatedRows[i],
                    virtualCurrentServerInfo);

                maxIdUpdated = true;
            }

            if (maxIdUpdated)
            {
                DebugWriter.WriteLine(LogArea.ServerInfo, "Updated max id in distantly related rows as well.");
            }


            return distantlyRelatedRowInfo.AllRelatedRows;
        }

        /// <summary>
        /// Runs UpdateRemoteServerInfoListSync on a thread-pool thread and returns at once. Errors
        /// reach only the callback, never this caller.
        /// </summary>
        public static void UpdateRemoteServerInfoListAsync(Guid requestId, SyncServerInfo relatedRow, string sendingServerConnInfo, string currentServerConnInfo, bool connectionInfosShouldNotMatch)
        {
            Action<Guid, SyncServerInfo, string, string, bool> del = UpdateRemoteServerInfoListSync;
            del.BeginInvoke(requestId, relatedRow, sendingServerConnInfo, currentServerConnInfo, connectionInfosShouldNotMatch, UpdateRemoteServerInfoListCallBack, null);
        }

        /// <summary>
        /// EndInvoke rethrows any exception from the background call; it is written to the console
        /// and not propagated.
        /// </summary>
        private static void UpdateRemoteServerInfoListCallBack(IAsyncResult result)
        {
            AsyncResult mi = (AsyncResult)result;
            try
            {
                if (mi.AsyncDelegate != null)
                {
                	((Action<Guid, SyncServerInfo, string, string, bool>) mi.AsyncDelegate).EndInvoke(result);
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        public static void UpdateRemoteServerInfoListSync(Guid requestId, SyncServerInfo relatedRow, string sendingServerConnInfo, string currentServerConnInfo, bool connectionInfosShouldNotMatch)
        {
            // Runs before RemoteServerUrl is read on the next line.
            ServerUrlParser.ParseServerUrlForSiteCommService(relatedRow);

            string loadBalUrl = ServerUrlParser.GetLoadBalServiceUrl(relatedRow.RemoteServerUrl);

            // A load balance URL on this machine is skipped, so a server never calls its own
            // service.
            if (EnvironmentHelper.IsLocalServerCall(loadBalUrl))
            {
                DebugWriter.WriteLine(LogArea.ServerInfo, "Skipping Load Balance Service UpdateServerInfoList() call, as this is a local call.");
                return;
            }

            Exception ex = null;

            // Every input goes into the key, so the same row sent with a different flag or
            // connection string gets its own cache entry.
            string key = "url=" + loadBalUrl +
                         "&rrci=" + relatedRow.ConnectionInfo +
                         "&rrrci=" + relatedRow.RemoteConnectionInfo +
                         "&ssci=" + sendingServerConnInfo +
                         "&csci=" + currentServerConnInfo +
                         "&cishnm=" + connectionInfosShouldNotMatch.ToString();

            // While a failure for this exact key is cached, the method returns without retrying
            // the remote server.
            if (_updateRemoteServerInfoListExceptionCacheHelper.GetCachedItem(key, ref ex))
            {
                if (ex != null)
                {
                    return;
                }
            }

            bool toBeCalled = false;
            // With the flag set, a row whose ConnectionInfo equals the current server's is
            // skipped; with it clear, every row is sent. For example, flag true and equal strings
            // gives toBeCalled = false.
            if (connectionInfosShouldNotMatch)
            {
                toBeCalled = (currentServerConnInfo != relatedRow.ConnectionInfo);
            }
            else
            {
                toBeCalled = true;
            }

            if (toBeCalled)
            {
                var channel = new ChannelManager<SyncLoadBalanceChannel>();

                try
                {
                    // A row belonging to the server that sent the update is not sent back to it.
                    if (sendingServerConnInfo != relatedRow.ConnectionInfo)
                    {
                        var loadBalProxy = channel.GetNonStreamedChannel(loadBalUrl, relatedRow.RemoteServerName);

                        DebugWriter.WriteLine(LogArea.ServerInfo, String.Format("Calling UpdateServerInfoList() on server url: {0}", loadBalUrl));

                        // One instance built from the related row is passed in both array
                        // arguments.
                        SyncServerInfo sendingServer = SyncServerInfo.CreateInstanceForRemoteServer(relatedRow);
                        JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                        loadBalProxy.UpdateServerInfoList(requestId, new[] { sendingServer },
                                                            relatedRow.ConnectionInfo,
                                                            relatedRow.RemoteConnectionInfo,
                                                            new[]
                                                                  {
                                                                      sendingServer
                                                                  });
                    }
                }
                catch (Exception connectionIssue)
                {
                    //Log exception
                    ConsoleWriter.WriteLine(connectionIssue, relatedRow,
                                                      ConnStringParser.GetSecureString(sendingServerConnInfo),
                                                      ConnStringParser.GetSecureString(currentServerConnInfo), connectionInfosShouldNotMatch);

                    // Only failures are cached; a successful call leaves no entry, so later calls
                    // with this key still go through.
                    _updateRemoteServerInfoListExceptionCacheHelper.AddToCache(key, connectionIssue);
                }
                finally
                {
                    // Closes the channel whether the call succeeded, threw, or was skipped by the
                    // check above.
                    if (channel != null)
                    { channel.Close(); }
                }

            }
        }
    }
}
