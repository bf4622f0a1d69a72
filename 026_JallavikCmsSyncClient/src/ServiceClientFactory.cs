namespace Jallavik.Cms.Sync.Client
{
    using ServiceConfiguration = Jallavik.WindowsServices.Common.ServiceConfiguration;
    using System;
    using System.ServiceModel;
    using System.ServiceModel.Channels;
    using System.ServiceModel.Security;

	using Jallavik.Cms.Sync.Client.SyncCommunicationScheduleServiceReference;
	using Jallavik.Cms.Sync.Client.SyncScheduleServiceReference;
	using Jallavik.FileSync.Common;
	using Jallavik.FileSync.Common.Sync;
	using Jallavik.Sync.Entities;
	using Jallavik.WindowsServices.Common;

    internal class ServiceClientFactory
    {
        // Hostname concat "server" is used to derive the client certificate published by remote service
        
        public static SyncScheduleServiceReference.ScheduleServiceClient CreateScheduleServiceClient(string serviceUrl)
        {
            // Use the TLS endpoint of the service
            serviceUrl = serviceUrl.Replace(@".svc", "TLS.svc");

            ScheduleServiceClient scheduleServiceClient = null;

            if (FileSyncUtils.IsIntegratedSecurityEnabled())
            {
                // create endpoint address
                EndpointAddress endpointAddress = new EndpointAddress(
                    // Server URL
                    new Uri(serviceUrl),

                    // Client Certificate
                    EndPointUtil.GetIdentity(ServiceConfiguration.GetHostName() + "server", true),

                    // Empty as we are not adding to endpoint address header
                    new AddressHeader[] { });

                scheduleServiceClient = new ScheduleServiceClient(FileSyncUtils.GetBindingForCommunication(), endpointAddress);
            }
            else
            {
                EndpointAddress endpointAddress = new EndpointAddress(
                    // Server URL
                    new Uri(serviceUrl),

                    // Client Certificate
                    EndPointUtil.GetIdentity(),

                    // Empty as we are not adding to endpoint address header
                    new AddressHeader[] { });
                scheduleServiceClient = new ScheduleServiceClient(FileSyncUtils.GetBindingForCommunication(), endpointAddress);
            }
            
            scheduleServiceClient.ClientCredentials.ServiceCertificate.Authentication.CertificateValidationMode = X509CertificateValidationMode.ChainTrust;

            WebCertificateProxy<IScheduleService>.Configure(scheduleServiceClient, ServiceConfiguration.GetHostName());

            return scheduleServiceClient;
        }

        public static SyncCommunicationScheduleClient CreateSyncCommunicationScheduleClient(string serviceUrl)
        {
            // Use the TLS endpoint of the service
            serviceUrl = serviceUrl.Replace(@".svc", "TLS.svc");

            SyncCommunicationScheduleClient client = null;

            if (FileSyncUtils.IsIntegratedSecurityEnabled())
            {
                // create endpoint address
                EndpointAddress endpointAddress = new EndpointAddress(
                    // Server URL
                    new Uri(serviceUrl),

                    // Client Certificate
                    EndPointUtil.GetIdentity(ServiceConfiguration.GetHostName() + "server", true),

                    // Empty as we are not adding to endpoint address header
                    new AddressHeader[] { });

            client = new SyncCommunicationScheduleClient(FileSyncUtils.GetBindingForCommunication(), endpointAddress);
            }
            else
            {
                EndpointAddress endpointAddress = new EndpointAddress(
                    // Server URL
                    new Uri(serviceUrl),

                    // Client Certificate
                    EndPointUtil.GetIdentity(),

                    // Empty as we are not adding to endpoint address header
                    new AddressHeader[] { });
                client = new SyncCommunicationScheduleClient(FileSyncUtils.GetBindingForCommunication(), endpointAddress);
            }

            client.ClientCredentials.ServiceCertificate.Authentication.CertificateValidationMode = X509CertificateValidationMode.ChainTrust;

            WebCertificateProxy<SyncCommunicationSchedule>.Configure(client, ServiceConfiguration.GetHostName());

            return client;
        }

        public static ISyncQueueServiceChannel CreateSyncQueueServiceClient(string serviceUrl, out ChannelManager<ISyncQueueServiceChannel> channelManager)
        {
            ISyncQueueServiceChannel syncQueueServiceClient = null;
            channelManager = new ChannelManager<ISyncQueueServiceChannel>();

            // Use the TLS endpoint of the service for the endpoint address
            string tlsServiceUrl = serviceUrl.Replace(@".svc", "TLS.svc");

            // Hostname concat "server" is used to derive the client certificate published by remote service
            if (FileSyncUtils.IsIntegratedSecurityEnabled())
            {
                EndpointAddress endpointAddress = new EndpointAddress(
                    // Server URL
                    new Uri(tlsServiceUrl),

                    // Client Certificate
                    EndPointUtil.GetIdentity(ServiceConfiguration.GetHostName() + "server", true),

                    // Empty as we are not adding to endpoint address header
                    new AddressHeader[] { });

                syncQueueServiceClient = channelManager.GetCustomChannel(serviceUrl, ServiceConfiguration.GetHostName(), endpointAddress);
            }
            else
            {
                EndpointAddress endpointAddress = new EndpointAddress(
                    // Server URL
                    new Uri(tlsServiceUrl),

                    // Client Certificate
                    EndPointUtil.GetIdentity(),

                    // Empty as we are not adding to endpoint address header
                    new AddressHeader[] { });
                syncQueueServiceClient = channelManager.GetCustomChannel(serviceUrl, ServiceConfiguration.GetHostName(), endpointAddress);
            }

            return syncQueueServiceClient;
        }
    }
}
