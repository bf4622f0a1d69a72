/*
 * Sends crawl requests and state queries for one CMS database to a remote helper service over WCF.
 * The constructor reads the database server and name from the request's connection string, and
 * every request carries both values so the service knows which database to work on. Each call
 * opens a fresh channel through SearchRequestServiceFactory and makes one request. It logs any
 * exception instead of throwing it, and closes the channel in finally. A delayed incremental crawl
 * sends nothing and only sets the shared CrawlFlag. The overloads that take a crawl type or
 * ignoreFlags discard those arguments.
 */
using System;
using System.Data.SqlClient;
using System.ServiceModel;

using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Search.Proxies.SearchRequestService;

namespace Jallavik.Cms.Search
{
    public class SearchServerCrawler : CrawlerBase
    {
        private const string ServiceEndpointFormat = "http://{0}:{1}/JallavikSearchServerHelperService/SearchRequestService.svc";
        private const string DefaultServiceEndpointPort = "8732";

        private string _serviceEndpoint;
        private string _databaseServer;
        private string _databaseName;
        
        public SearchServerCrawler()
        {
            // SqlConnectionStringBuilder throws ArgumentException on a malformed connection
            // string, so construction fails in that case. Missing keys leave DataSource or
            // InitialCatalog as empty strings.
            SqlConnectionStringBuilder connectionBuilder = new SqlConnectionStringBuilder(CrawlerBase.RequestInfo.GetRequestInformation().ConnectionString);
            _databaseServer = connectionBuilder.DataSource;
            _databaseName = connectionBuilder.InitialCatalog;
        }

        private string ServiceEndpoint
        {
            get
            {
                // The endpoint is built once from the host part of AdminService plus port 8732;
                // the scheme, port and path of AdminService are dropped. A null or relative
                // AdminService makes new Uri throw, nothing is cached, and the next access tries
                // again.
                if (String.IsNullOrEmpty(_serviceEndpoint))
                {
                    Uri uri = new Uri(this.Settings.AdminService);
                    _serviceEndpoint = String.Format(ServiceEndpointFormat, uri.Host, DefaultServiceEndpointPort);
                }

                return _serviceEndpoint;
            }
        }

        public ServerState GetState()
        {
            // Stays null if the call throws or the service returns no response, so callers must
            // handle a null result.
            ServerState state = null;
            ISearchRequestService proxy = null;

            try
            {
                GetStateRequest request = new GetStateRequest();
                request.DatabaseServer = this._databaseServer;
                request.DatabaseName = this._databaseName;

                // Assigned inside the try so that, if Create throws, proxy is still null and the
                // Close in finally does nothing.
                proxy = SearchRequestServiceFactory.Create(this.ServiceEndpoint);
                GetStateResponse response = proxy.GetState(request);
                if (response != null)
                {
                    state = response.State;
                }
            }
            catch (Exception ex)
            {
                Log.WriteError(ex);
            }
            finally
            {
                SearchRequestServiceFactory.Close(proxy);
            }

            return state;
        }

        public override void StartIncrementalCrawl()
        {
            // The parameterless form is delayed, so it only sets the flag.
            this.StartIncrementalCrawl(true);
        }

        public override void StartIncrementalCrawl(bool isDelayed)
        {
            if (this.IsEnabled)
            {
                Log.WriteInfo("SearchServerCrawler: REQUESTING INCREMENTAL CRAWL");

                if (isDelayed)
                {
                    // No request is sent on this path; only the shared CrawlFlag singleton is set.
                    CrawlFlag.Instance.Set();
                }
                else
                {
                    ISearchRequestService proxy = null;

                    try
                    {
                        StartIncrementalCrawlRequest request = new StartIncrementalCrawlRequest();
                        request.DatabaseServer = this._databaseServer;
                        request.DatabaseName = this._databaseName;
                        // Only the non-delayed branch reaches this line, so Delayed is always
                        // false here.
                        request.Delayed = isDelayed;
                        proxy = SearchRequestServiceFactory.Create(this.ServiceEndpoint);
                        proxy.StartIncrementalCrawl(request);
                    }
                    catch (Exception ex)
                    {
                        Log.WriteError(ex);
                    }
                    finally
                    {
                        SearchRequestServiceFactory.Close(proxy);
                    }
                }
            }
        }

        public override void StartFullCrawl()
        {
            if (this.IsEnabled)
            {
                Log.WriteInfo("SearchServerCrawler: REQUESTING FULL CRAWL");

                // Full crawls have no delayed form; an enabled crawler always calls the service.
                ISearchRequestService proxy = null;

                try
                {
                    StartFullCrawlRequest request = new StartFullCrawlRequest();
                    request.DatabaseServer = this._databaseServer;
                    request.DatabaseName = this._databaseName;

                    proxy = SearchRequestServiceFactory.Create(this.ServiceEndpoint);
                    proxy.StartFullCrawl(request);
                }
                catch (Exception ex)
                {
                    Log.WriteError(ex);
                }
                finally
                {
                    SearchRequestServiceFactory.Close(proxy);
                }
            }
        }

        /// <summary>
        /// This overload and the ones below ignore crawlType and ignoreFlags.
        /// StartIncrementalCrawl(crawlType) falls through to the parameterless form and is
        /// therefore delayed.
        /// </summary>
        public override void StartIncrementalCrawl(Contracts.CrawlType crawlType)
        {
            this.StartIncrementalCrawl();
        }

        public override void StartIncrementalCrawl(bool isDelayed, Contracts.CrawlType crawlType)
        {
            this.StartIncrementalCrawl(isDelayed);
        }

        public override void StartFullCrawl(Contracts.CrawlType crawlType)
        {
            this.StartFullCrawl();
        }

        public override void StartIncrementalCrawl(bool isDelayed, Contracts.CrawlType crawlType, bool ignoreFlags)
        {
            StartIncrementalCrawl(isDelayed, crawlType);
        }

        public override void StartFullCrawl(Contracts.CrawlType crawlType, bool ignoreFlags)
        {
            StartFullCrawl(crawlType);
        }
    }
}
