/*
 * Builds WCF client channels for the IConfigureSearchServer contract and shuts them down again.
 * Create makes a WSHttpBinding with security and reliable sessions turned off, opens a
 * ChannelFactory on it for the given URL, and returns a channel from it. Close takes such a
 * channel back and either closes it or, if it has faulted, aborts it. A caller uses the channel
 * from Create and then hands it to Close.
 */
namespace Jallavik.Cms.Search
{
    using System;
    using System.ServiceModel;
    using Jallavik.Cms.Search.Proxies.ConfigureSearchServerService;

    internal class ConfigureSearchServerServiceFactory
    {
        internal static IConfigureSearchServer Create(string endpoint)
        {
            Jallavik.Cms.Instrumentation.Log.WriteVerbose("SearchRequestServiceFactory.Create() - " + endpoint);
            return GetClient<IConfigureSearchServer>(endpoint);
        }

        internal static void Close(IConfigureSearchServer service)
        {
            Jallavik.Cms.Instrumentation.Log.WriteVerbose("SearchRequestServiceFactory.Close()");
            // Channels from ChannelFactory implement ICommunicationObject. The as cast yields null
            // for anything else, and for a null service, and the private Close then does nothing.
            Close(service as ICommunicationObject);
        }

        private static void Close(ICommunicationObject communicationObject)
        {
            if (communicationObject != null)
            {
                // Close throws on a faulted channel, so a faulted channel is aborted instead.
                // Abort drops the channel without a graceful shutdown.
                if (communicationObject.State != CommunicationState.Faulted)
                {
                    communicationObject.Close();
                }
                else
                {
                    communicationObject.Abort();
                }
            }
        }

        private static T GetClient<T>(string serviceUrl)
        {
            // new Uri throws UriFormatException for a malformed endpoint and ArgumentNullException
            // for null, before any factory exists.
            var channelFactory = new ChannelFactory<T>(GetWsHttpBinding(), new EndpointAddress(new Uri(serviceUrl)));

            // The factory is opened first, and CreateChannel then returns a proxy typed as T.
            channelFactory.Open();

            return channelFactory.CreateChannel();
        }

        private static WSHttpBinding GetWsHttpBinding()
        {
            var wsHttpBinding = new WSHttpBinding();
            wsHttpBinding.ReliableSession.Ordered = false;
            wsHttpBinding.ReliableSession.InactivityTimeout = TimeSpan.MaxValue;
            wsHttpBinding.ReliableSession.Enabled = false;
            wsHttpBinding.Security.Mode = SecurityMode.None;
            wsHttpBinding.Security.Message.ClientCredentialType = MessageCredentialType.None;
            wsHttpBinding.Security.Message.NegotiateServiceCredential = false;
            wsHttpBinding.Security.Message.EstablishSecurityContext = false;
            wsHttpBinding.CloseTimeout = TimeSpan.FromSeconds(60);
            // 2147483647 is int.MaxValue. Together with the reader quotas below, no size or depth
            // limit stops a large reply from being read.
            wsHttpBinding.MaxReceivedMessageSize = 2147483647;
            wsHttpBinding.ReceiveTimeout = TimeSpan.FromSeconds(60);
            wsHttpBinding.SendTimeout = TimeSpan.FromSeconds(60);
            wsHttpBinding.ReaderQuotas.MaxArrayLength = int.MaxValue;
            wsHttpBinding.ReaderQuotas.MaxDepth = int.MaxValue;
            wsHttpBinding.ReaderQuotas.MaxStringContentLength = int.MaxValue;
            wsHttpBinding.ReaderQuotas.MaxBytesPerRead = int.MaxValue;
            wsHttpBinding.ReaderQuotas.MaxNameTableCharCount = int.MaxValue;
            wsHttpBinding.ReaderQuotas.MaxArrayLength = int.MaxValue;
            wsHttpBinding.ReaderQuotas.MaxBytesPerRead = int.MaxValue;
            wsHttpBinding.ReaderQuotas.MaxDepth = int.MaxValue;
            wsHttpBinding.ReaderQuotas.MaxNameTableCharCount = int.MaxValue;
            wsHttpBinding.ReaderQuotas.MaxStringContentLength = int.MaxValue;
            return wsHttpBinding;
        }

        public ConfigureSearchServerServiceFactory()
        {
        }
    }
}
