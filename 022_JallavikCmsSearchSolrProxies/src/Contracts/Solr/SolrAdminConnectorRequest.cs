namespace Jallavik.Cms.Search.Contracts.Solr
{
    /// <summary>
    /// Connection information for the search server's admin service: the endpoint the
    /// SolrAdminConnector's client is based on, and the Windows (Negotiate) credentials it sends.
    /// </summary>
    public class SolrAdminConnectorRequest
    {
        /// <summary>
        /// Absolute base URI of the admin service; the connector's routes are relative to it.
        /// </summary>
        public string Endpoint { get; set; }

        /// <summary>
        /// User name of the admin credentials.
        /// </summary>
        public string User { get; set; }

        /// <summary>
        /// Password of the admin credentials.
        /// </summary>
        public string Password { get; set; }

        /// <summary>
        /// Windows domain of the admin credentials; also names the target (HTTP\domain) of the
        /// Negotiate authentication.
        /// </summary>
        public string Domain { get; set; }
    }
}
