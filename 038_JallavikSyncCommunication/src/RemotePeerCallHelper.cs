namespace Jallavik.Sync.Communication
{
    using Jallavik.FileSync.Common;
    using Jallavik.Sync.Communication.SiteCommunicationServiceReference;

    /// <summary>
    /// Runs a named action on a peer's site communication service (SiteCommunicationService2.svc):
    /// the arguments travel as a binary-serialized object array, and the result comes back the
    /// same way.
    /// </summary>
    internal static class RemotePeerCallHelper
    {
        internal const string GET_HASH_CODES_FOR_FILESYNC_METHOD = "GetHashCodesForFileSync";
        internal const string GET_HASH_CODES_FOR_FILES_METHOD = SiteCommService.ExecuteActionOnPeerService.GetHashCodesForFiles;
        internal const string HANDLE_FILE_SYNC_JUNK_FILES_METHOD = SiteCommService.ExecuteOneWayActionOnPeerService.HandleFileSyncJunkFiles;

        /// <summary>Runs the action on the peer at url and returns its result.</summary>
        internal static T GetResultFromRemoteSiteCommService<T>(string identifier, object[] parameters, string url) where T : class
        {
            ChannelManager<ISiteCommunicationChannel> channelManager = new ChannelManager<ISiteCommunicationChannel>();
            try
            {
                ISiteCommunicationChannel channel = channelManager.GetNonStreamedChannel(url);
                byte[] result = channel.ExecuteActionOnPeerService(identifier, BinaryObjectSerializer<object>.Serialize(parameters));
                return BinaryObjectSerializer<T>.Deserialize(result);
            }
            finally
            {
                channelManager.Close();
            }
        }

        /// <summary>Starts the action on the peer at url without waiting for its result.</summary>
        internal static void MakeOneWayCallToSiteCommService(string identifier, object[] parameters, string url)
        {
            ChannelManager<ISiteCommunicationChannel> channelManager = new ChannelManager<ISiteCommunicationChannel>();
            try
            {
                ISiteCommunicationChannel channel = channelManager.GetNonStreamedChannel(url);
                channel.ExecuteOneWayActionOnPeerService(identifier, BinaryObjectSerializer<object>.Serialize(parameters));
            }
            finally
            {
                channelManager.Close();
            }
        }
    }
}

namespace Jallavik.Sync.Communication
{
    using Jallavik.FileSync.Common;
    using Jallavik.Sync.Communication.SyncCommunicationServiceReference;

    /// <summary>Names of the actions a peer's site communication service runs (RemotePeerCallHelper's identifiers).</summary>
    internal static class RemoteCallFunctions
    {
        internal const string GetContentRelUrlByAssetId = SiteCommService.ExecuteActionOnPeerService.GetContentRelUrlByAssetId;
    }

    /// <summary>Asks another server's scheduled sync communication service about its sites.</summary>
    internal static class SecureSyncComm
    {
        /// <summary>The CMS sites of the server whose schedule service is at scheduleServiceUrl.</summary>
        internal static RemoteSiteConfigurationData[] GetAllCMSSitesInformation(string scheduleServiceUrl, string siteAddress)
        {
            ChannelManager<SyncCommunicationScheduleChannel> channelManager = new ChannelManager<SyncCommunicationScheduleChannel>();
            try
            {
                return channelManager.GetNonStreamedChannel(scheduleServiceUrl).GetAllCMSSitesInformation(scheduleServiceUrl, siteAddress);
            }
            finally
            {
                channelManager.Close();
            }
        }
    }
}
