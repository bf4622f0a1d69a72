namespace Jallavik.Cms.Sync.Client
{
    using System;

    /// <summary>
    /// This class is used to upgrade service endpoint URLs in Instances/{Site}/SyncSettings/Relationships/*.xml (For example, Instances/{Site}/SyncSettings/Relationships/Global.xml)
    /// </summary>
    public class ServiceEndpointRelationshipUpgrade : IRelationshipUpgrade
    {
        /// <summary>
        /// The old service port
        /// </summary>
        private const int OldServicePort = 8732;

        /// <summary>
        /// The new service port
        /// </summary>
        private const int NewServicePort = 8732;

        /// <summary>
        /// The old endpoint address
        /// </summary>
        private const string OldEndpointAddress = "SiteCommunicationService.svc";

        /// <summary>
        /// The new endpoint address
        /// </summary>
        private const string NewEndpointAddress = "SiteCommunicationService2.svc";

        /// <summary>
        /// The Execute method changes the endpoint address from SiteCommunicationService.svc to SiteCommunicationService2.svc if present
        /// Old : http://localhost:8732/Jallavik.FileSync.Service/SiteCommunicationService.svc
        /// New : http://localhost:8732/Jallavik.FileSync.Service/SiteCommunicationService2.svc
        /// </summary>
        /// <param name="relationship">The relationship.</param>
        public void Execute(Relationship relationship)
        {
            bool saveUgradedEndpoints = false;

            string localEndpoint = this.FixPortNumber(relationship.LocalSite.ServiceEndpoint);
            localEndpoint = this.FixAddress(localEndpoint);
            if (relationship.LocalSite.ServiceEndpoint.ToLower() != localEndpoint.ToLower())
            {
                relationship.LocalSite.ServiceEndpoint = localEndpoint;
                saveUgradedEndpoints = true;
            }

            string remoteEndpoint = this.FixPortNumber(relationship.RemoteSite.ServiceEndpoint);
            remoteEndpoint = this.FixAddress(remoteEndpoint);
            if (relationship.RemoteSite.ServiceEndpoint.ToLower() != remoteEndpoint.ToLower())
            {
                relationship.RemoteSite.ServiceEndpoint = remoteEndpoint;
                saveUgradedEndpoints = true;
            }

            if (saveUgradedEndpoints)
            {
                relationship.SaveAll();
            }
        }

        /// <summary>
        /// Fixes the port number.
        /// </summary>
        /// <param name="endpoint">The endpoint.</param>
        /// <returns>Service Endpoint with corrected port number</returns>
        private string FixPortNumber(string endpoint)
        {
            string fixedUriPort = endpoint;
            if (!string.IsNullOrEmpty(endpoint))
            {
                try
                {
                    UriBuilder builder = new UriBuilder(endpoint);
                    if (builder.Port == ServiceEndpointRelationshipUpgrade.OldServicePort)
                    {
                        builder.Port = ServiceEndpointRelationshipUpgrade.NewServicePort;
                    }

                    fixedUriPort = builder.Uri.AbsoluteUri;
                }
                catch (UriFormatException)
                {
                }
            }

            return fixedUriPort;
        }

        private string FixAddress(string endpoint)
        {
            string fixedUriAddress = endpoint;
            if (!string.IsNullOrEmpty(endpoint))
            {
                try
                {
                    fixedUriAddress = endpoint.Replace(ServiceEndpointRelationshipUpgrade.OldEndpointAddress, ServiceEndpointRelationshipUpgrade.NewEndpointAddress);
                    UriBuilder builder = new UriBuilder(fixedUriAddress);
                    fixedUriAddress = builder.Uri.AbsoluteUri;
                }
                catch
                {
                }
            }

            return fixedUriAddress;
        }
    }
}
