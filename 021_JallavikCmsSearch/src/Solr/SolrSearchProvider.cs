/*
 * Runs keyword and advanced searches against a Solr query web service and turns the reply into a
 * search response. An advanced search is copied into a keyword search, and both go through the
 * same path. That path checks the site's search settings, validates the criteria, builds and logs
 * a request, and sends it over a WCF channel. It then maps any service fault to a specific search
 * exception, or passes the reply through a response builder. The channel factory is kept in the
 * shared cache, and process-wide TLS settings are applied once by the static constructor.
 */
namespace Jallavik.Cms.Search.Solr
{
    using System;
    using System.Net;
    using System.Net.Security;
    using System.Security.Cryptography.X509Certificates;
    using System.Security.Principal;
    using System.ServiceModel;
    using System.Text;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Search.Expressions;
    using Jallavik.Cms.Search.Exceptions;
    using Jallavik.Cms.Search.Proxies.SolrQueryService;
    using Jallavik.Cms.Search.Validation;
    using Jallavik.Cms.Instrumentation;

    using CookieEncryption;

    using Proxy = Jallavik.Cms.Search.Proxies.SolrQueryService;
    using Contracts.Solr;

    /// <summary>
    /// Provides an abstraction over the Solr webservice proxy calls.
    /// </summary>
    /// <seealso cref="Jallavik.Cms.Search.ISearchProvider" />
    public class SolrSearchProvider : ISearchProvider
    {
        /// <summary>
        /// Cache key under which the configured channel factory is shared between instances and
        /// requests.
        /// </summary>
        private const string QueryServiceCacheKey = "jallavik_SolrQueryServiceChannelFactory";

        /// <summary>
        /// Name of the client endpoint configuration used when the query service address is not
        /// https; ChannelFactory looks the name up in the application's service model
        /// configuration.
        /// </summary>
        private const string QueryServiceEndpointName = "BasicHttpBinding_ISolrQueryService";

        /// <summary>
        /// Name of the client endpoint configuration used when the query service address uses the
        /// https scheme.
        /// </summary>
        private const string QueryServiceSecureEndpointName = "BasicHttpBindingSecure_ISolrQueryService";

        /// <summary>
        /// Per-instance copy of the site's search settings, filled on first use by the Settings
        /// property.
        /// </summary>
        private SearchSettingsData settings;

        /// <summary>
        /// Runs once per application domain before the first use of the class, so every instance
        /// shares the same suggested-results service and the same ServicePointManager settings.
        /// </summary>
        static SolrSearchProvider()
        {
            SuggestedResults = Jallavik.Cms.ObjectFactory.GetSuggestedResults();
            SupportSSLRequest();
        }

        /// <summary>
        /// Changes ServicePointManager, which affects every HTTP connection in the process and not
        /// only calls to the query service.
        /// </summary>
        private static void SupportSSLRequest()
        {
            ServicePointManager.ServerCertificateValidationCallback = new RemoteCertificateValidationCallback(
                (object sender,
                 X509Certificate certificate,
                 X509Chain chain,
                 SslPolicyErrors sslPolicyErrors) =>
                {
                    // A certificate is accepted only when the platform reports no SSL policy
                    // errors; any chain, name or availability error rejects the connection.
                    return sslPolicyErrors == SslPolicyErrors.None;
                });
            ServicePointManager.Expect100Continue = true;
            // The flags are combined so that TLS 1.0, 1.1 and 1.2 are all offered, and the server
            // picks among them.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls
                    | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;
        }

        private SearchSettingsData Settings
        {
            get
            {
                // A null result from the settings manager is not remembered, so the next access
                // asks for the settings again.
                if (settings == null)
                {
                    ISearchSettings settingsManager = Jallavik.Cms.ObjectFactory.GetSearchSettings();
                    this.settings = settingsManager.GetItem();
                }

                return this.settings;
            }
        }

        /// <summary>
        /// Static, so it is shared by all instances; it is passed to every response builder in
        /// Search.
        /// </summary>
        private static ISuggestedResults SuggestedResults { get; set; }

        /// <summary>
        /// Executes the specified keyword search.
        /// </summary>
        /// <param name="criteria">The search criteria.</param>
        /// <returns>
        /// The response from the search provider.
        /// </returns>
        public SearchResponseData Search(KeywordSearchCriteria criteria)
        {
            // Settings are checked before validation so that a site with no search configuration
            // fails fast with a settings error rather than a validation or connection error.
            if (this.Settings == null || this.Settings == SearchSettingsData.Empty)
            {
                throw new SettingsNotFoundException("No search configuration was found for this site. Please register your site with a search provider and try again.");
            }

            this.Validate(criteria);

            // The three flags are set before any Add call so the builder has them when it composes
            // the query parts.
            SolrQueryRequestBuilder requestBuilder = new SolrQueryRequestBuilder(this.Settings)
            {
                IncludeSpecialTermResults = criteria.IncludeSuggestedResults,
                EnableStemming = criteria.EnableStemming,
                ImplicitAnd = criteria.ImplicitAnd
            };

            requestBuilder.AddQueryText(criteria.QueryText);
            requestBuilder.AddLocale(criteria.Locale);
            requestBuilder.AddReturnProperties(criteria.ReturnProperties);
            requestBuilder.AddPagingInfo(criteria.PagingInfo);
            requestBuilder.AddExpression(criteria.ExpressionTree);
            requestBuilder.AddOrderData(criteria.OrderBy);
            requestBuilder.AddRefinementCriteria(criteria.Refinement);

            Expression query;
            // Build also returns the parsed query expression through the out parameter;
            // AddQueryTerms uses it later to report the terms that were searched.
            Proxy.SolrRequest request = requestBuilder.Build(criteria.Locale.ID, out query);
            // The raw query text is attached after Build, alongside the composed query, so the
            // service receives both.
            request.Keyword = criteria.QueryText;
            
            // Instrumentation: Log query info to Jallavik CMS Log
            this.LogRequest(request);

            Proxy.SolrResponse response;
            try
            {
                // The channel is closed after a single call, or aborted if the call or close fails.
                // The cached factory stays open for later channels.
                ISolrQueryServiceChannel channel = this.GetClient();
                try
                {
                    response = channel.Search(request);
                    channel.Close();
                }
                catch
                {
                    channel.Abort();
                    throw;
                }
            }
            catch (FaultException<ExceptionDetail> ex)
            {
                throw this.HandleFaultException(ex);
            }
            catch (Exception ex)
            {
                throw new SearchException("An error occurred while submitting the query.", ex);
            }

            // Each builder step reads a different part of the reply; paging uses the service's
            // TotalRecords with the requested paging to work out the page data.
            var responseBuilder = new SolrQueryResponseBuilder(this.Settings, criteria, SuggestedResults);
            responseBuilder.AddReleventResults(response.Results);
            responseBuilder.AddHighlights(response.Highlights);
            responseBuilder.AddPagingInfo(criteria.PagingInfo, response.TotalRecords);
            responseBuilder.AddElapsedTime(response.ElapsedTime);
            responseBuilder.AddRefinementResults(response.Facets);
            responseBuilder.AddSpellingSuggestions(criteria.QueryText, response.SpellingSuggestions);
            responseBuilder.AddQueryTerms(query);

            // Suggested results are added only on request, which matches the
            // IncludeSpecialTermResults flag given to the request builder.
            if (criteria.IncludeSuggestedResults)
            {
                responseBuilder.AddSuggestedResults();
            }

            return responseBuilder.Build();
        }

        /// <summary>
        /// Executes the specified advanced search.
        /// </summary>
        /// <param name="criteria">The search criteria.</param>
        /// <returns>
        /// The response from the search provider.
        /// </returns>
        public SearchResponseData Search(AdvancedSearchCriteria criteria)
        {
            // The shared criteria fields are copied into a keyword search, so settings checks,
            // validation, logging and fault mapping all happen in one path.
            KeywordSearchCriteria converted = new KeywordSearchCriteria()
                                                  {
                                                      EnableStemming = criteria.EnableStemming,
                                                      ExpressionTree = criteria.ExpressionTree,
                                                      IncludeSuggestedResults = criteria.IncludeSuggestedResults,
                                                      Locale = criteria.Locale,
                                                      OrderBy = criteria.OrderBy,
                                                      PagingInfo = criteria.PagingInfo,
                                                      Permission = criteria.Permission,
                                                      Refinement = criteria.Refinement,
                                                      ReturnProperties = criteria.ReturnProperties,
                                                      Scope = criteria.Scope,
                                                      Similarity = criteria.Similarity
                                                  };

            return this.Search(converted);
        }

        /// <summary>
        /// Returns a new channel on each call, built from a factory that is created once and then
        /// reused while it stays in the cache.
        /// </summary>
        private ISolrQueryServiceChannel GetClient()
        {
            Caching.ICacheManager cache = Jallavik.Cms.ObjectFactory.GetCacheManager();
            var factory =
                cache.Get(QueryServiceCacheKey)
                as ChannelFactory<ISolrQueryServiceChannel>;

            // On a cache miss the factory is built from the current settings; changes to the
            // address or credentials take effect only once the cached factory is gone.
            if (factory == null)
            {
                Uri result = new Uri(this.Settings.QueryService);

                if (result.Scheme == "https")
                {
                    factory = new ChannelFactory<ISolrQueryServiceChannel>(QueryServiceSecureEndpointName);
                }
                else
                {
                    factory = new ChannelFactory<ISolrQueryServiceChannel>(QueryServiceEndpointName);
                }

                // The endpoint address from the settings replaces whatever address the named
                // endpoint configuration holds.
                factory.Endpoint.Address = new EndpointAddress(this.Settings.QueryService);
                factory.Credentials.Windows.AllowedImpersonationLevel = TokenImpersonationLevel.Impersonation;

                // The admin password is copied one character at a time into a SecureString,
                // because NetworkCredential takes it in that form here.
                System.Security.SecureString passwordString = new System.Security.SecureString();
                foreach (char a in this.Settings.Provider.AdminCredentials.Password.ToCharArray())
                {
                    passwordString.AppendChar(a);
                }

                factory.Credentials.Windows.ClientCredential = new NetworkCredential(
                    this.Settings.Provider.AdminCredentials.Username,
                    passwordString,
                    this.Settings.Provider.AdminCredentials.Domain);

                // The factory is cached for five minutes, so later searches in that window share
                // it without reading credentials again.
                cache.Add(QueryServiceCacheKey, factory, TimeSpan.FromMinutes(5));
            }

            return factory.CreateChannel();
        }

        /// <summary>
        /// Runs the queryable-property rule and the sortable-property rule against the criteria
        /// before any request is built.
        /// </summary>
        private void Validate(SearchCriteria criteria)
        {
                ICriteriaValidationRule queryablePropertyRule = new QueryablePropertyValidationRule(criteria);
                ICriteriaValidationRule sortablePropertyRule = new SortablePropertyValidationRule(criteria);

                CriteriaValidator validator = new CriteriaValidator();
                validator.AddRule(queryablePropertyRule);
                validator.AddRule(sortablePropertyRule);

                validator.Validate();
        }

        /// <summary>
        /// Virtual, so a derived provider can map fault codes to exceptions differently; the caller
        /// throws whatever this returns.
        /// </summary>
        protected virtual SearchException HandleFaultException(FaultException<ExceptionDetail> faultException)
        {
            SearchException exception = null;

            // A missing fault code or code name becomes an empty string, which falls to the
            // default case and yields a plain SearchException.
            string errorCode = faultException.Code == null ? string.Empty : faultException.Code.Name ?? string.Empty;

            switch (errorCode)
            {
                case "ERROR_BAD_PROPERTY":
                    exception = new InvalidPropertyException(faultException);
                    break;
                case "ERROR_BAD_QUERY":
                    exception = new MalformedExpressionException("The search expression is malformed or references a property that does not exist.", faultException);
                    break;
                case "ERROR_BAD_SCOPE":
                    exception = new InvalidScopeException(faultException);
                    break;
                case "ERROR_NO_QUERY":
                    exception = new EmptyQueryException(faultException);
                    break;
                case "ERROR_ALL_NOISE":
                    exception = new AllNoiseException(faultException);
                    break;
                case "ERROR_NO_AUTHORIZATION":
                    exception = new SearchAuthorizationException(faultException);
                    break;
                case "ERROR_NO_RESULTS_FOUND":
                    exception = new NoResultsException(faultException);
                    break;
                case "ERROR_NO_PROPERTIES":
                    exception = new EmptyReturnPropertiesException(faultException);
                    break;
                // These known infrastructure codes, and any code not listed, all map to the
                // generic SearchException wrapping the fault.
                case "ERROR_NO_ENDPOINT":
                case "ERROR_SERVICE_INIT_FAILED":
                case "ERROR_BAD_CONNECTION":
                case "ERROR_UNKNOWN":
                default:
                    exception = new SearchException(faultException);
                    break;
            }

            // The mapped exception's message is logged at info level before it is returned to be
            // thrown.
            if (exception != null)
            {
                // Instrumentation: Log search exception to Jallavik CMS Log
                Log.WriteInfo(exception.Message);
            }

            return exception;
        }

        /// <summary>
        /// Writes the outgoing request to the log as text, one section per part of the request.
        /// </summary>
        private void LogRequest(SolrRequest request)
        {
            StringBuilder logMessage = new StringBuilder();

            logMessage.AppendLine(string.Format("Query: {0}", request.Query));
            logMessage.AppendLine();

            // Each list section is written only when its list is non-null and has items, so empty
            // filters, facets or sort orders leave no heading behind.
            if (request.FilterQueries != null && request.FilterQueries.Count > 0)
            {
                logMessage.AppendLine("Filter Queries:");
                request.FilterQueries.ForEach(q =>
                {
                    logMessage.AppendLine(q);
                });

                logMessage.AppendLine();
            }

            if (request.UniqueValueFacets != null && request.UniqueValueFacets.Count > 0)
            {
                logMessage.AppendLine("Unique Value Facets:");
                request.UniqueValueFacets.ForEach(f =>
                {
                    logMessage.AppendLine(f);
                });

                logMessage.AppendLine();
            }

            if (request.FacetQueries != null && request.FacetQueries.Count > 0)
            {
                logMessage.AppendLine("Facet Queries:");
                request.FacetQueries.ForEach(q =>
                {
                    logMessage.AppendLine(q);
                });

                logMessage.AppendLine();
            }

            if (request.SortOrder != null && request.SortOrder.Count > 0)
            {
                logMessage.AppendLine("Sort:");
                request.SortOrder.ForEach(s =>
                {
                    // Each sort entry is written on its own line as its field name and direction;
                    // for example, a descending title sort reads "Field: title, Ascending: False".
                    logMessage.AppendLine(string.Format("Field: {0}, Ascending: {1}", s.Field, s.IsAscending));
                });

                logMessage.AppendLine();
            }

            // Page size, start row and return properties are always written, even when they hold
            // default values.
            logMessage.AppendLine(string.Format("Page Size: {0}", request.PageSize))
                .AppendLine();
            logMessage.AppendLine(string.Format("Start Row: {0}", request.StartRow))
                .AppendLine();
            logMessage.AppendLine(string.Format("Return Properties: {0}", string.Join(", ", request.ReturnProperties)));

            Log.WriteInfo(logMessage.ToString());
        }
    }
}
