/*
 * Creates WCF channels to the search request service over one fixed WSHttpBinding and shuts them
 * down again. Create opens a ChannelFactory for the given URL and returns a channel from it. Close
 * closes that channel, or aborts it if it has faulted, and the crawler in this document calls it
 * in a finally block.
 */
namespace Jallavik.Cms.Search
{
    using System;
    using System.ServiceModel;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Search.Proxies.SearchRequestService;

    internal class SearchRequestServiceFactory
    {
        internal static ISearchRequestService Create(string endpoint)
        {
            Log.WriteVerbose("SearchRequestServiceFactory.Create() - " + endpoint);

            return GetClient<ISearchRequestService>(endpoint);
        }

        internal static void Close(ISearchRequestService service)
        {
            Log.WriteVerbose("SearchRequestServiceFactory.Close()");

            // The cast yields null for a null service, so calling Close after a failed Create does
            // nothing.
            Close(service as ICommunicationObject);
        }

        private static void Close(ICommunicationObject communicationObject)
        {
            if (communicationObject != null)
            {
                // Close throws on a faulted channel, so a faulted channel is aborted instead.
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
            // new Uri throws for a null or relative URL, and that happens before any channel
            // exists.
            ChannelFactory<T> factory = new ChannelFactory<T>(GetHttpBinding(), new EndpointAddress(new Uri(serviceUrl)));
            factory.Open();

            return factory.CreateChannel();
        }

        private static WSHttpBinding GetHttpBinding()
        {
            WSHttpBinding binding = new WSHttpBinding();
            binding.OpenTimeout = TimeSpan.FromMinutes(10);
            binding.CloseTimeout = TimeSpan.FromMinutes(1);
            // 2147483647 is Int32.MaxValue, the same ceiling used for the reader quotas, so large
            // responses are not refused because of their size.
            binding.MaxReceivedMessageSize = 2147483647;
            binding.ReceiveTimeout = TimeSpan.MaxValue;
            binding.SendTimeout = TimeSpan.FromMinutes(10);
            binding.ReaderQuotas.MaxArrayLength = Int32.MaxValue;
            binding.ReaderQuotas.MaxDepth = Int32.MaxValue;
            binding.ReaderQuotas.MaxStringContentLength = Int32.MaxValue;
            binding.ReaderQuotas.MaxBytesPerRead = Int32.MaxValue;
            binding.ReaderQuotas.MaxNameTableCharCount = Int32.MaxValue;
            binding.ReaderQuotas.MaxArrayLength = Int32.MaxValue;
            binding.ReaderQuotas.MaxBytesPerRead = Int32.MaxValue;
            binding.ReaderQuotas.MaxDepth = Int32.MaxValue;
            binding.ReaderQuotas.MaxNameTableCharCount = Int32.MaxValue;
            binding.ReaderQuotas.MaxStringContentLength = Int32.MaxValue;
            // Reliable sessions and security are both off, so the service must use a binding with
            // matching settings.
            binding.ReliableSession.Enabled = false;
            binding.ReliableSession.Ordered = false;
            binding.Security.Mode = SecurityMode.None;

            return binding;
        }
    }
}
