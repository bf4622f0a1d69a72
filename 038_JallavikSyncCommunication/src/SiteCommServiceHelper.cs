/*
 * Calls the site communication service to list remote folders and to check whether a database is
 * provisioned for sync. Each remote call opens a non-streamed channel through a ChannelManager,
 * increments the remote WCF call counter once per service call, and closes the manager in a
 * finally block so the channel is released even when the call throws. Both provisioning checks
 * first turn the given URL into the service URL, and when that URL points at this machine they
 * call SiteCommunicationService in process instead of over a channel.
 */
using System.Collections.Generic;
using System.IO;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Communication.SiteCommunicationServiceReference;
using Jallavik.Sync.Entities;
using Jallavik.Sync.Framework;
using Jallavik.Sync.SyncServices;

namespace Jallavik.Sync.Communication
{
    internal static class SiteCommServiceHelper
    {
        /// <summary>
        /// Fetches the folder list in two phases: a summary call returns a request id and a page
        /// count, then each page is fetched with that id and appended in page order. For example,
        /// PageCount 3 makes four service calls (one summary, pages 0, 1 and 2). An unsuccessful
        /// response, or a null or zero page count, yields an empty list rather than null.
        /// </summary>
        internal static List<DirectoryInfo> GetRemoteSubFolders(string topFolderPath, string wcfUrl, SearchOption option)
        {
            ChannelManager<ISiteCommunicationChannel> channelManager = new ChannelManager<ISiteCommunicationChannel>();

            ISiteCommunicationChannel syncCommClient = channelManager.GetNonStreamedChannel(wcfUrl);
            try
            {
                JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                GetAllSubFoldersResponse response = syncCommClient.GetAllSubFoldersSummary(topFolderPath, option);

                List<DirectoryInfo> allFoldersFromRemote = new List<DirectoryInfo>();

                if (response.Success)
                {
                    if (response.PageCount != null && response.PageCount > 0)
                    {
                        for (int pageNumber = 0; pageNumber < response.PageCount; pageNumber++)
                        {
                            // Counted per page so the counter matches the number of service calls
                            // actually made.
                            JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                            DirectoryInfo[] pagedFoldersList = syncCommClient.GetPagedSubFolders(response.RequestId, pageNumber);

                            // A null page adds nothing; later pages are still fetched.
                            if (pagedFoldersList != null)
                            {
                                allFoldersFromRemote.AddRange(pagedFoldersList);
                            }
                        }
                    }
                }

                return allFoldersFromRemote;
            }
            finally
            {
                channelManager.Close();
            }
        }

        internal static bool IsDBProvisionedForSyncAndScopeExists(string serverUrl, string connectionString, string sitePath, string scopeName)
        {
            DebugWriter.WriteLine("Executing IsDBProvisionedForSyncAndScopeExists() method.");

            ISiteCommunicationChannel syncCommClient = null;
            try
            {
                // Normalised before the local-call test so the test and the channel both use the
                // service URL.
                serverUrl = ServerUrlParser.GetSiteCommServiceUrl(serverUrl);

                // The in-process branch makes no channel and does not touch the remote call
                // counter.
                if (EnvironmentHelper.IsLocalServerCall(serverUrl))
                {
                    SiteCommunicationService syncCommService = new SiteCommunicationService();
                    return syncCommService.IsDBProvisionedForSyncAndScopeExists(connectionString, sitePath, scopeName);
                }
                else
                {
                    ChannelManager<ISiteCommunicationChannel> channelManager = new ChannelManager<ISiteCommunicationChannel>();
                    try
                    {
                        syncCommClient = channelManager.GetNonStreamedChannel(serverUrl);
                        JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                        return syncCommClient.IsDBProvisionedForSyncAndScopeExists(connectionString, sitePath, scopeName);
                    }
                    finally
                    {
                        channelManager.Close();
                    }
                }
            }
            catch
            {
                // Any failure, local or remote, is counted here and then rethrown unchanged, so
                // callers still see the original exception.
                JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
                throw;
            }
        }

        /// <summary>
        /// Same flow as IsDBProvisionedForSyncAndScopeExists, but without a scope name, so the
        /// check is not tied to one particular scope.
        /// </summary>
        internal static bool IsDBProvisionedForSyncAndAnyScopeExists(string serverUrl, string connectionString, string sitePath)
        {
            DebugWriter.WriteLine("Executing IsDBProvisionedForSyncAndAnyScopeExists() method.");

            ISiteCommunicationChannel syncCommClient = null;
            try
            {
                serverUrl = ServerUrlParser.GetSiteCommServiceUrl(serverUrl);

                if (EnvironmentHelper.IsLocalServerCall(serverUrl))
                {
                    SiteCommunicationService syncCommService = new SiteCommunicationService();
                    return syncCommService.IsDBProvisionedForSyncAndAnyScopeExists(connectionString, sitePath);
                }
                else
                {
                    ChannelManager<ISiteCommunicationChannel> channelManager = new ChannelManager<ISiteCommunicationChannel>();
                    try
                    {
                        syncCommClient = channelManager.GetNonStreamedChannel(serverUrl);
                        JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

                        return syncCommClient.IsDBProvisionedForSyncAndAnyScopeExists(connectionString, sitePath);
                    }
                    finally
                    {
                        channelManager.Close();
                    }
                }
            }
            catch
            {
                JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
                throw;
            }
        }
    }
}
