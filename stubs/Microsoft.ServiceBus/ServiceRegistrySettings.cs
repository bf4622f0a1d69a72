// Stand-in for the Azure Service Bus relay client (Microsoft.ServiceBus.dll): the endpoint behavior
// that says whether and under which name a relayed endpoint is listed in the namespace's service
// registry. No relay is here, so the behavior only carries its settings and adds nothing to the
// endpoint it is applied to.
using System.ServiceModel.Channels;
using System.ServiceModel.Description;
using System.ServiceModel.Dispatcher;

namespace Microsoft.ServiceBus
{
    public enum DiscoveryType
    {
        Public = 0,
        Private = 1,
    }

    public class ServiceRegistrySettings : IEndpointBehavior
    {
        public ServiceRegistrySettings()
        {
            DiscoveryMode = DiscoveryType.Private;
        }

        public ServiceRegistrySettings(DiscoveryType discoveryType)
        {
            DiscoveryMode = discoveryType;
        }

        public DiscoveryType DiscoveryMode { get; set; }

        public string DisplayName { get; set; }

        public void AddBindingParameters(ServiceEndpoint endpoint, BindingParameterCollection bindingParameters)
        {
        }

        public void ApplyClientBehavior(ServiceEndpoint endpoint, ClientRuntime clientRuntime)
        {
        }

        public void ApplyDispatchBehavior(ServiceEndpoint endpoint, EndpointDispatcher endpointDispatcher)
        {
        }

        public void Validate(ServiceEndpoint endpoint)
        {
        }
    }
}
