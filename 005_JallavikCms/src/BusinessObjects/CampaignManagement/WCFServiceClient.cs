namespace Jallavik.Cms.BusinessObjects.CampaignManagement
{
    using System;
    using System.ServiceModel;
    using System.ServiceModel.Channels;
    using Jallavik.Cms.CampaignManagement;

    /// <summary>
    /// A client of a service of the DxH hub at an end point address: net.tcp addresses use the
    /// binding configuration Constants.DxHTcpBinding, http and https addresses a basic binding. The
    /// channel opens on the first call; without an address the client is unconnected and every
    /// call throws.
    /// </summary>
    internal abstract class WCFServiceClient<T> where T : class
    {
        private readonly string endPointUrl;
        private ChannelFactory<T> factory;
        private T serviceInstance;

        protected WCFServiceClient(string endPointUrl)
        {
            this.endPointUrl = endPointUrl;
        }

        /// <summary>
        /// The channel to the service, created on first use.
        /// </summary>
        protected T ServiceInstance
        {
            get
            {
                if (serviceInstance == null)
                {
                    if (string.IsNullOrEmpty(endPointUrl))
                    {
                        throw new InvalidOperationException("The DxH connection has no end point: the hub is not connected.");
                    }
                    Uri address = new Uri(endPointUrl);
                    Binding binding = address.Scheme == Uri.UriSchemeNetTcp
                        ? (Binding)new NetTcpBinding(Constants.DxHTcpBinding)
                        : new BasicHttpBinding(address.Scheme == Uri.UriSchemeHttps ? BasicHttpSecurityMode.Transport : BasicHttpSecurityMode.None);
                    factory = new ChannelFactory<T>(binding, new EndpointAddress(address));
                    serviceInstance = factory.CreateChannel();
                }
                return serviceInstance;
            }
        }

        /// <summary>
        /// Runs a call of the service. When it fails and abortOnError is set, the channel is
        /// dropped, so that the next call opens a new one; the error is passed on.
        /// </summary>
        protected void InvokeService(Action handler, bool abortOnError)
        {
            try
            {
                handler();
            }
            catch (Exception)
            {
                if (abortOnError)
                {
                    Close(true);
                }
                throw;
            }
        }

        /// <summary>
        /// Closes the channel, if one is open.
        /// </summary>
        public void CloseService()
        {
            Close(false);
        }

        private void Close(bool abort)
        {
            ICommunicationObject channel = serviceInstance as ICommunicationObject;
            serviceInstance = null;
            foreach (ICommunicationObject item in new[] { channel, factory })
            {
                if (item == null)
                {
                    continue;
                }
                if (abort || item.State == CommunicationState.Faulted)
                {
                    item.Abort();
                }
                else
                {
                    try
                    {
                        item.Close();
                    }
                    catch (CommunicationException)
                    {
                        item.Abort();
                    }
                    catch (TimeoutException)
                    {
                        item.Abort();
                    }
                }
            }
            factory = null;
        }
    }
}
