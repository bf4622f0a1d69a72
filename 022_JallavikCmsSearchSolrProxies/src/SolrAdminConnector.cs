using System.Net;
using System.Net.Http;
using Jallavik.Cms.Search.Contracts.Solr;

namespace Jallavik.Cms.Search.Solr.Proxies
{
    public class SolrAdminConnector
    {
        #region Members

        /// <summary>
        /// Solr Admin Connector
        /// </summary>
        private static SolrAdminConnector instance = null;

        /// <summary>
        /// Locking Object
        /// </summary>
        private static readonly object lockObject = new object();

        /// <summary>
        /// Http Client used for the Calls
        /// </summary>
        private HttpClient client;

        #endregion

        #region Routes

        /// <summary>
        /// Route to Start an Incremental Crawl
        /// </summary>
        public const string IncrementalCrawlActionRoute = "/solr/admin/StartIncrementalCrawl";

        /// <summary>
        /// Route to Start a Full Crawl
        /// </summary>
        public const string FullCrawlActionRoute = "/solr/admin/StartFullCrawl";

        /// <summary>
        /// Route to Get the State
        /// </summary>
        public const string GetStateActionRoute = "/solr/status";

        #endregion

        #region Request Entity

        /// <summary>
        /// Request Entity Contains the Information to Create the Connection
        /// </summary>
        private readonly SolrAdminConnectorRequest _adminConnectorRequest;

        #endregion

        #region Constructor

        /// <summary>
        /// Create Client Connection
        /// </summary>
        /// <param name="adminConnectorRequest">Request Entity</param>
        private SolrAdminConnector(SolrAdminConnectorRequest adminConnectorRequest)
        {
            _adminConnectorRequest = adminConnectorRequest;

            var handler = new HttpClientHandler();
            if (adminConnectorRequest != null)
            {
                var credentialCache = new CredentialCache();
                credentialCache.Add(
                    new System.Uri(adminConnectorRequest.Endpoint),
                    "Negotiate",
                    new NetworkCredential(adminConnectorRequest.User, adminConnectorRequest.Password, adminConnectorRequest.Domain));
                handler.Credentials = credentialCache;
                try
                {
                    AuthenticationManager.CustomTargetNameDictionary[adminConnectorRequest.Endpoint] = string.Format("HTTP\\{0}", adminConnectorRequest.Domain);
                }
                catch (System.NotImplementedException)
                {
                    // Mono has no target-name dictionary; Negotiate then uses its default target.
                }
            }

            client = new HttpClient(handler);
            client.BaseAddress = new System.Uri(adminConnectorRequest.Endpoint);

            // Configure the Client to Support Different Security Protocols
            SupportSSLRequest();
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Setup Support SSL
        /// </summary>
        private static void SupportSSLRequest()
        {
            System.Net.ServicePointManager.ServerCertificateValidationCallback = (sender, certificate, chain, sslPolicyErrors) => sslPolicyErrors == System.Net.Security.SslPolicyErrors.None;
            System.Net.ServicePointManager.Expect100Continue = true;
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls |
                                                              System.Net.SecurityProtocolType.Tls11 |
                                                              System.Net.SecurityProtocolType.Tls12;
        }
        #endregion

        #region Base Method
        /// <summary>
        /// Get the Instance
        /// </summary>
        /// <param name="adminConnectorRequest"></param>
        /// <returns></returns>
        public static SolrAdminConnector Instance(SolrAdminConnectorRequest adminConnectorRequest)
        {
            lock (lockObject)
            {
                if (instance == null)
                {
                    instance = new SolrAdminConnector(adminConnectorRequest);
                }

                return instance;
            }
        }

        /// <summary>
        /// Call the Method Hit the Server and Download the Information to the Entity
        /// </summary>
        /// <typeparam name="T">Entity Type for the Return Type</typeparam>
        /// <param name="url">URI to make call</param>
        /// <returns>Returns the Information that was pulled from the service</returns>
        public T GetObject<T>(string url)
        {
            HttpResponseMessage response;

            try
            {
                response = client.GetAsync(url).Result;
                if (response.IsSuccessStatusCode)
                {
                    return response.Content.ReadAsAsync<T>().Result;
                }
                return default(T);
            }
            catch
            {
                return default(T);
            }
        }

        /// <summary>
        /// Call a Method Hit the Server and Upload the Information to the Entity
        /// </summary>
        /// <typeparam name="T">Entity Type for Upload</typeparam>
        /// <typeparam name="U">Entity Type for Return</typeparam>
        /// <param name="url">Server URI that Contains the Method to Upload the Data</param>
        /// <returns>The Updated Version of the Entity</returns>
        public U UploadObject<T, U>(T itemToUpload, string url, HttpVerbs verb = HttpVerbs.POST)
            where U : class
        {
            var formatter = new System.Net.Http.Formatting.JsonMediaTypeFormatter();
            HttpContent upload = new ObjectContent<T>(itemToUpload, formatter);

            HttpResponseMessage response = null;

            if (verb == HttpVerbs.POST)
            {
                response = client.PostAsync(url, upload).Result;
            }
            else if (verb == HttpVerbs.PUT)
            {
                response = client.PutAsync(url, upload).Result;
            }

            return formatter.ReadFromStreamAsync(typeof(U), response.Content.ReadAsStreamAsync().Result, null, null).Result as U;
        }

        #endregion
    }
}
