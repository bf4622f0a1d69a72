namespace Jallavik.Sync.Communication
{
    using System;
    using Jallavik.FileSync.Common;
    using Jallavik.Sync.Communication.SiteCommunicationServiceReference;
    using Jallavik.WindowsServices.Common;

    /// <summary>
    /// The scheduled sync communication service (SyncCommunicationScheduleService2.svc): it runs
    /// the ESync requests of the sites through the handlers of this assembly and asks the sites'
    /// site communication services (local or peer) for their details.
    /// </summary>
    public partial class SyncCommunicationScheduledService : SyncCommunicationServiceCommon
    {
        /// <summary>
        /// A site's configuration, as the site communication service of the server at serviceUrl
        /// gives it (its load-balancing details when the call is a load-balanced one).
        /// </summary>
        internal SiteConfigurationData GetSiteConfigurationData(string serviceUrl, string connectionString, string siteAddress, string sitePath, bool isLoadBalancedCall)
        {
            ChannelManager<ISiteCommunicationChannel> channelManager = new ChannelManager<ISiteCommunicationChannel>();
            try
            {
                ISiteCommunicationChannel channel = channelManager.GetNonStreamedChannel(ServerUrlParser.GetSiteCommServiceUrl(serviceUrl));
                RaiseServerBeingCalledEvent(channel.RemoteAddress, "GetCMSSiteInformationSecured()", DateTime.UtcNow);
                return isLoadBalancedCall
                    ? channel.GetLoadBalSiteInformationSecured(ServiceConfiguration.GetHostName(), siteAddress, sitePath)
                    : channel.GetCMSSiteInformationSecured(ServiceConfiguration.GetHostName(), siteAddress, sitePath);
            }
            finally
            {
                channelManager.Close();
            }
        }

        /// <summary>Whether the site at remoteUrl may take part in a sync (its licence allows it).</summary>
        public bool IsSyncable(string remoteUrl, string connectionString, string siteAddress, string sitePath)
        {
            ChannelManager<ISiteCommunicationChannel> channelManager = new ChannelManager<ISiteCommunicationChannel>();
            try
            {
                ISiteCommunicationChannel channel = channelManager.GetNonStreamedChannel(ServerUrlParser.GetSiteCommServiceUrl(remoteUrl));
                RaiseServerBeingCalledEvent(channel.RemoteAddress, "IsSyncable()", DateTime.UtcNow);
                return channel.IsSyncable(connectionString, sitePath);
            }
            finally
            {
                channelManager.Close();
            }
        }
    }
}
