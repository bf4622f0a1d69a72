/*
 * Serves query completions from an external completion web service and rejects every
 * query-suggestion request with a logged NotSupportedException. GetQueryCompletions validates the
 * settings and the request, clamps the count and stores the configured endpoint in a field.
 * GetQueryCompletionFromService then builds the GET URL, authenticates with Negotiate using the
 * provider's admin credentials, and parses the JSON reply. Search and Solr settings are loaded
 * lazily on first use and kept for the instance's lifetime. HandleWebException turns web failures
 * into SearchException, reading the service's JSON error body when there is one.
 */
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Search.Contracts;
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.Search.Proxies;
using Jallavik.Cms.Search.Solr.Client;
using System;
using System.IO;
using System.Net;
using System.Text;
using System.Web;

namespace Jallavik.Cms.Search.Solr
{
    public class SolrQueryPropositionService : IQueryProposition
    {
        /// <summary>
        /// Cached after the first load through Settings. If the load returns null, it is tried
        /// again on the next access.
        /// </summary>
        private SearchSettingsData settings;
        private SolrSettingsData solrSettings;
        /// <summary>
        /// Written by GetQueryCompletions on each call and read by GetQueryCompletionFromService,
        /// which must run only after it has been set.
        /// </summary>
        private string queryPropositionServiceEndpoint;
        private readonly string SpaceCharacter = " ";

        public SolrQueryPropositionService() { }

        private SearchSettingsData Settings
        {
            get
            {
                if (settings == null)
                {
                    ISearchSettings searchSettings = ObjectFactory.GetSearchSettings();
                    settings = searchSettings.GetItem();
                }
                return settings;
            }
        }

        private SolrSettingsData SolrSettings
        {
            get
            {
                if (solrSettings == null)
                {
                    SolrSettingsManager mgr = new SolrSettingsManager();
                    solrSettings = mgr.GetItem();
                }
                return solrSettings;
            }
        }

        public QuerySuggestionResponse GetQuerySuggestions(string searchText, int maxCount)
        {
            // Both suggestion overloads log a warning before throwing, so each rejected call
            // leaves a log entry.
            Log.WriteWarning("The Solr Search Provider that your site is configured for, does not support requesting Query Suggestions.");
            throw new NotSupportedException("The Solr Search Provider that your site is configured for, does not support requesting Query Suggestions.");
        }

        public QuerySuggestionResponse GetQuerySuggestions(QuerySuggestionRequest request)
        {
            Log.WriteWarning("The Solr Search Provider that your site is configured for, does not support requesting Query Suggestions.");
            throw new NotSupportedException("The Solr Search Provider that your site is configured for, does not support requesting Query Suggestions.");
        }

        /// <summary>
        /// Checks run in this order: settings, endpoint, null request, empty query, multi-word
        /// query, then count limits. So when settings are missing, even a null request gets
        /// SettingsNotFoundException.
        /// </summary>
        public QueryCompletionResponse GetQueryCompletions(QueryCompletionRequest request)
        {
            QueryCompletionResponse response = new QueryCompletionResponse();

            if (Settings == null)
            {
                throw new SettingsNotFoundException("SolrQueryPropositionService.GetQueryCompletions: Search settings for this site could not be found.");
            }

            SearchExtendedConfiguration searchExtendedConfiguration = SearchExtendedConfiguration.FromXml(Settings.ExtendedConfiguration);

            if (string.IsNullOrWhiteSpace(searchExtendedConfiguration.QuerySuggestionServiceEndpoint))
            {
                throw new SettingsNotFoundException("SolrQueryPropositionService.GetQueryCompletions: Query Completion Service endpoint for this site could not be found.");
            }

            queryPropositionServiceEndpoint = searchExtendedConfiguration.QuerySuggestionServiceEndpoint;

            if (request == null)
            {
                throw new ArgumentNullException("request");
            }

            if (string.IsNullOrWhiteSpace(request.Query))
            {
                throw new ArgumentException("SolrQueryPropositionService.GetQueryCompletions: Query cannot be null or empty");
            }

            // Only a literal space counts here, so a query with a tab passes through. Multi-word
            // queries get an empty response instead of an exception.
            if (request.Query.Contains(SpaceCharacter))
            {
                Log.WriteInfo("Query Completions can only be requested for individual words only");
                return new QueryCompletionResponse();
            }

            // Clamps the count on the caller's own request object: 50 becomes 30, and 0 or -5
            // becomes 10.
            if(request.MaxCount>30)
            {
                request.MaxCount = 30;
                Log.WriteInfo("SolrQueryPropositionService.GetQueryCompletions: AutoComplete MaxCount cannot exceed 30 ");
            }

            if(request.MaxCount<=0)
            {
                request.MaxCount = 10;
                Log.WriteInfo("SolrQueryPropositionService.GetQueryCompletions: AutoComplete MaxCount cannot be zero, defaulted to 10");
            }

            return GetQueryCompletionFromService(request);
        }

        public QueryCompletionResponse GetQueryCompletions(string searchText, int maxCount)
        {
            if (string.IsNullOrWhiteSpace(searchText))
            {
                throw new ArgumentException("SolrQueryPropositionService.GetQueryCompletions: searchText cannot be null or empty");
            }
            // This form uses index order, which the service request later sends as sortorder=text.
            return GetQueryCompletions(new QueryCompletionRequest(searchText, maxCount,QueryCompletionSortOrder.Index));
        }

        public QueryCompletionResponse GetQueryCompletions(string searchText, int maxCount, QueryCompletionSortOrder sortOrder)
        {
            if (string.IsNullOrWhiteSpace(searchText))
            {
                throw new ArgumentException("SolrQueryPropositionService.GetQueryCompletions: searchText cannot be null or empty");
            }
            return GetQueryCompletions(new QueryCompletionRequest(searchText, maxCount, sortOrder));
        }

        private QueryCompletionResponse GetQueryCompletionFromService(QueryCompletionRequest request)
        {
            QueryCompletionResponse queryCompletionResponse = new QueryCompletionResponse();

            if (String.IsNullOrEmpty(request.Query))
            {
                return queryCompletionResponse;
            }

            SearchProvider provider = Settings.Provider;

            try
            {
                // Parsing the endpoint here means a malformed endpoint fails with
                // UriFormatException, which the general catch wraps in SearchException.
                var uri = new Uri(queryPropositionServiceEndpoint);
                StringBuilder requestToService = new StringBuilder(queryPropositionServiceEndpoint + "/QueryCompletion?");

                // Only the query text is URL-encoded; language, dictionary, core and handler are
                // appended as they are. For query shoe, popular order and count 10, the URL is the
                // endpoint followed by /QueryCompletion?q=shoe&sortorder=popular&count=10, then
                // the remaining parameters.
                requestToService.Append("q=" + HttpUtility.UrlEncode(request.Query));

                if (request.SortOrder == QueryCompletionSortOrder.Popular)
                {
                    requestToService.Append("&sortorder=popular");
                }
                else
                {
                    requestToService.Append("&sortorder=text");
                }

                requestToService.Append("&count=" + request.MaxCount.ToString());
                IRequestInfoProvider requestInfoProvider = ObjectFactory.GetRequestInfoProvider();
                requestToService.Append("&language=" + requestInfoProvider.GetRequestInformation().DefaultContentLanguage.ToString());
                requestToService.Append("&dictionary=" + request.DictionaryName);
                requestToService.Append("&core=" + SolrSettings.CoreId);
                requestToService.Append("&handler=" + request.HandlerName);

                var req = new WebClient { Encoding = Encoding.UTF8 };
                // The credentials apply only to the endpoint URI and only for the Negotiate
                // scheme, using the provider's admin user name, password and domain.
                var currentAccessCredentials = new CredentialCache
                {
                    {
                        new Uri(queryPropositionServiceEndpoint), "Negotiate",
                        new NetworkCredential(
                            provider.AdminCredentials.Username, provider.AdminCredentials.Password, provider.AdminCredentials.Domain)
                    }
                };
                req.Credentials = currentAccessCredentials;

                // The key keeps only scheme, host and port with a trailing slash, so every path on
                // that server uses the HTTP\domain target name for Negotiate.
                String baseAddress = uri.Scheme + Uri.SchemeDelimiter + uri.Host + ":" + uri.Port + "/";
                try
                {
                    System.Net.AuthenticationManager.CustomTargetNameDictionary[baseAddress] = string.Format("HTTP\\{0}", provider.AdminCredentials.Domain);
                }
                catch (NotImplementedException)
                {
                    // Mono has no target-name dictionary; Negotiate then uses its default target.
                }

                // DownloadString blocks until the service answers, and a failing status raises
                // WebException, which is handled below.
                queryCompletionResponse = SolrJsonSpellCheckResponeParser.ParseSolrJsonSpellCheckReponse(req.DownloadString(requestToService.ToString()));
                
            }
            catch (WebException wex)
            {
                // An exception thrown inside this catch does not reach the general catch below, so
                // the SearchException from HandleWebException goes to the caller as it is.
                throw HandleWebException(wex);
            }
            catch (Exception ex)
            {
                throw new SearchException("Exception in SolrQueryPropositionService.GetQueryCompletionFromService ", ex);
            }

            return queryCompletionResponse;
        }

        /// <summary>
        /// Starts from a plain SearchException wrapping wex and replaces it only when the body
        /// deserialises into error data. BAD_REQUEST gets a WebException-prefixed message, and
        /// every other code gets the generic one. Any failure while reading, including a
        /// WebException with no response, is swallowed and the plain exception is returned.
        /// </summary>
        private SearchException HandleWebException(WebException wex)
        {
            QueryPropositionErrorData restError = null;

            SearchException searchException = new SearchException(wex);

            try
            {
                using (var sr = new StreamReader(wex.Response.GetResponseStream()))
                {
                    string test = sr.ReadToEnd();

                    if (!string.IsNullOrWhiteSpace(test))
                    {
                        restError = SolrJsonSpellCheckResponeParser.Deserialise<QueryPropositionErrorData>(test);

                        if (restError != null)
                        {
                            switch (restError.ErrorCode)
                            {
                                case "BAD_REQUEST":
                                    searchException = new SearchException(string.Format("WebException in SolrQueryPropositionService.GetQueryCompletion. Message: {0} StackTrace: {1} ",
                                    restError.Message, restError.StackTrace), wex);
                                    break;

                                case "ERROR_UNKNOWN":
                                case "EXCEPTION":
                                default:
                                    searchException = new SearchException(string.Format("Exception in SolrQueryPropositionService.GetQueryCompletion. Message: {0} StackTrace: {1} ",
                                    restError.Message, restError.StackTrace), wex);
                                    break;
                            }
                            // The service's exception type is logged at info level here but is not
                            // part of the returned message.
                            Log.WriteInfo(string.Format("Exception: {0} Message: {1} StackTrace: {2} ", restError.ExceptionType, restError.Message, restError.StackTrace));
                        }
                    }
                }
            }
            catch
            {
                // Unable to retrieve a response. 
            }

            return searchException;
        }
    }
}
