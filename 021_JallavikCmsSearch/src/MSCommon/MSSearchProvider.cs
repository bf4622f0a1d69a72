/*
 * The shared base for search providers that call a remote query service over WCF. Each call gets a
 * channel from a ChannelFactory that is built from the search settings with Windows/NTLM admin
 * credentials and cached for five minutes. KeywordQuery and FullTextQuery both log the request,
 * open an OperationContextScope on that channel, let an MSAuthenticationHandler apply the given
 * Permission, and then send the call. Service faults go through HandleException, which turns the
 * fault code into a specific SearchException subtype. Any other failure aborts the channel and is
 * wrapped in a SearchException. The cache manager and suggested-results manager are static and
 * shared by all providers, while the settings belong to each instance.
 */
using System;
using System.Dynamic;
using System.Linq;
using System.ServiceModel;
using System.Text;

using Jallavik.Cms.Common;
using Jallavik.Cms.Search.Proxies.QueryService;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Search.MSCommon
{
    abstract class MSSearchProvider : ISearchProvider
    {
        protected const string QueryServiceCacheKey = "jallavik_QueryServiceChannelFactory";
        protected const string QueryServiceEndpointName = "BasicHttpBinding_IQueryService";

        /// <summary>
        /// Loaded once per provider instance in the constructor. CreateQueryServiceClient reads it
        /// only when the cached factory is missing.
        /// </summary>
        ISearchSettings settings;
        static Caching.ICacheManager cacheManager;
        static ISuggestedResults suggestedResultsManager;

        public abstract SearchResponseData Search(KeywordSearchCriteria criteria);
        public abstract SearchResponseData Search(AdvancedSearchCriteria criteria);

        public MSSearchProvider()
        {
            settings = ObjectFactory.GetSearchSettings();
        }

        /// <summary>
        /// Runs once per AppDomain, before the first provider is built, so every subclass uses the
        /// same cache manager and suggested-results manager.
        /// </summary>
        static MSSearchProvider()
        {
            cacheManager = ObjectFactory.GetCacheManager();
            suggestedResultsManager = ObjectFactory.GetSuggestedResults();

            return;
        }

        protected static Caching.ICacheManager CacheManager
        {
            get
            {
                return cacheManager;
            }
        }
        protected static ISuggestedResults SuggestedResultsManager
        {
            get
            {
                return suggestedResultsManager;
            }
        }

        protected ISearchSettings Settings
        {
            get
            {
                return settings;
            }
        }

        /// <summary>
        /// Sends one keyword query on a new channel and returns the response. The using block
        /// disposes the channel after the call, and also when an exception propagates.
        /// </summary>
        protected virtual KeywordQueryResponse KeywordQuery(KeywordQueryRequest request, Permission permission)
        {
            KeywordQueryResponse response = null;

            using (IQueryServiceChannel queryClient = CreateQueryServiceClient())
            {
                // The request is logged before the call, so it is in the log even when the service
                // call fails.
                LogRequest(request);

                try
                {
                    // Both the authentication step and the query run inside this scope, so they
                    // share this channel's OperationContext.
                    using (OperationContextScope operationScope = new OperationContextScope(queryClient))
                    {
                        IAuthenticationHandler handler = new MSAuthenticationHandler(queryClient);
                        handler.Handle(permission);

                        response = queryClient.KeywordQuery(request);
                    }
                }
                catch (FaultException<ExceptionDetail> faultException)
                {
                    // Fault codes become typed exceptions such as InvalidPropertyException or
                    // NoResultsException. The channel is left to the using block's Dispose here.
                    throw HandleException(faultException);
                }
                catch (Exception exception)
                {
                    // For any other failure, Abort tears the channel down at once instead of
                    // leaving only the graceful close that Dispose would try.
                    queryClient.Abort();
                    throw new SearchException(exception);
                }
            }

            return response;
        }

        /// <summary>
        /// Runs a full-text query built from the given query packet.
        /// </summary>
        protected virtual FullTextQueryResponse FullTextQuery(QueryPacket packet, Permission permission)
        {
            // Requires packet.Query, its Context.QueryText and its Range to be non-null. These are
            // read outside the try, so a null there surfaces unwrapped rather than as a
            // SearchException.
            FullTextQueryResponse response = null;

            using (IQueryServiceChannel queryClient = CreateQueryServiceClient())
            {
                // Only the query text, range, implicit-AND and stemming flags are taken from the
                // packet. The other packet settings are not sent with a full-text request.
                var request = new FullTextQueryRequest
                {
                    QueryText = packet.Query.Context.QueryText.Content,
                    PagingInfo = new Proxies.QueryService.PagingInfo {
                        StartRow = packet.Query.Range.StartAt,
                        RecordsPerPage = packet.Query.Range.Count
                    },
                    ImplicitAnd = packet.Query.ImplicitAndBehavior,
                    EnableStemming = packet.Query.EnableStemming,
                };

                // Language is used as a locale only when it is a positive integer. "7" sets Locale
                // to 7, while "en-us", "0" or "-3" leave Locale at its default.
                int locale;
                if(int.TryParse(packet.Query.Context.QueryText.Language, out locale)
                    && locale > 0)
                {
                    request.Locale = locale;
                }

                LogRequest(request);

                try
                {
                    using (OperationContextScope operationScope = new OperationContextScope(queryClient))
                    {
                        IAuthenticationHandler handler = new MSAuthenticationHandler(queryClient);
                        handler.Handle(permission);

                        response = queryClient.FullTextQuery(request);
                    }

                }
                catch (FaultException<ExceptionDetail> faultException)
                {
                    throw HandleException(faultException);
                }
                catch (Exception exception)
                {
                    queryClient.Abort();
                    // Details is explicitly cleared on the wrapper, which the keyword path does
                    // not do.
                    throw new SearchException(exception) { Details = null };
                }
            }

            return response;
        }


        /// <summary>
        /// Picks the exception type from the fault code's Name by string match. Unknown or listed
        /// generic codes fall through to a plain SearchException, so a non-null exception is always
        /// returned for the caller to throw.
        /// </summary>
        protected virtual SearchException HandleException(FaultException<ExceptionDetail> faultException)
        {
            SearchException ekException = null;
            // A missing Code or missing Name becomes the empty string, which reaches the default
            // branch.
            string error = faultException.Code == null ? String.Empty : (faultException.Code.Name ?? String.Empty);

            switch (error)
            {
                case "ERROR_BAD_PROPERTY":
                    ekException = new InvalidPropertyException(faultException);
                    break;
                case "ERROR_BAD_QUERY":
                    ekException = new MalformedExpressionException(faultException);
                    break;
                case "ERROR_BAD_SCOPE":
                    ekException = new InvalidScopeException(faultException);
                    break;
                case "ERROR_NO_QUERY":
                    ekException = new EmptyQueryException(faultException);
                    break;
                case "ERROR_ALL_NOISE":
                    ekException = new AllNoiseException(faultException);
                    break;
                case "ERROR_NO_AUTHORIZATION":
                    ekException = new SearchAuthorizationException(faultException);
                    break;
                case "ERROR_NO_RESULTS_FOUND":
                    ekException = new NoResultsException(faultException);
                    break;
                case "ERROR_NO_RESPONSE":
                case "ERROR_BAD_REQUEST":
                case "ERROR_SERVER":
                default:
                    ekException = new SearchException(faultException);
                    break;
            }

            //log the error
            if (ekException != null)
            {
                // Faults are logged at info level, with the message of the mapped exception.
                Log.WriteInfo(ekException.Message);
            }

            return ekException;
        }

        /// <summary>
        /// Returns a new channel from a ChannelFactory that is shared through the cache manager.
        /// Only a cache miss rebuilds the factory, and that rebuild reads the current settings.
        /// </summary>
        protected virtual IQueryServiceChannel CreateQueryServiceClient()
        {
            ChannelFactory<IQueryServiceChannel> factory = CacheManager.Get(QueryServiceCacheKey) as ChannelFactory<IQueryServiceChannel>;

            if (factory == null)
            {
                var settings = Settings.GetItem();

                // The endpoint name selects the binding and contract from configuration. The
                // address is then replaced with the query service URL from the search settings.
                factory = new ChannelFactory<IQueryServiceChannel>(QueryServiceEndpointName);
                factory.Endpoint.Address = new EndpointAddress(settings.QueryService);

                // Every channel from this factory authenticates as the configured admin account
                // over Windows/NTLM with impersonation allowed, whatever permission is applied
                // later per call.
                factory.Credentials.Windows.AllowedImpersonationLevel = System.Security.Principal.TokenImpersonationLevel.Impersonation;
                factory.Credentials.Windows.AllowNtlm = true;
                factory.Credentials.Windows.ClientCredential.Domain = settings.Provider.AdminCredentials.Domain;
                factory.Credentials.Windows.ClientCredential.UserName = settings.Provider.AdminCredentials.Username;
                factory.Credentials.Windows.ClientCredential.Password = settings.Provider.AdminCredentials.Password;

                // Stored for five minutes. Once the cache drops it, the next call builds a new
                // factory, which picks up changed settings or credentials.
                CacheManager.Add(QueryServiceCacheKey, factory, TimeSpan.FromMinutes(5));
            }

            // Each call returns its own channel, which the caller owns and must dispose or abort.
            return factory.CreateChannel();
        }

        /// <summary>
        /// Writes the request fields one per line to the info log. PagingInfo, ReturnProperties and
        /// SortOrders must be non-null, because String.Join and Array.ConvertAll throw on a null
        /// array.
        /// </summary>
        protected void LogRequest(KeywordQueryRequest request)
        {
            StringBuilder logMessageBuilder = new StringBuilder();

            logMessageBuilder.AppendFormat("QueryText: {0}", request.QueryText).AppendLine();
            logMessageBuilder.AppendFormat("PagingInfo.StartRow: {0}", request.PagingInfo.StartRow).AppendLine();
            logMessageBuilder.AppendFormat("PagingInfo.RecordsPerPage: {0}", request.PagingInfo.RecordsPerPage).AppendLine();
            logMessageBuilder.AppendFormat("ReturnProperties: {0}", String.Join(", ", request.ReturnProperties)).AppendLine();
            // Each sort order is formatted as "name [direction]", so two orders give for example
            // "SortOrders: Title [Ascending], Size [Descending]".
            logMessageBuilder.AppendFormat("SortOrders: {0}", String.Join(", ", Array.ConvertAll<SortOrder, string>(request.SortOrders, sortOrder => String.Format("{0} [{1}]", sortOrder.PropertyName, sortOrder.Direction)))).AppendLine();
            logMessageBuilder.AppendFormat("EnableStemming: {0}", request.EnableStemming).AppendLine();
            logMessageBuilder.AppendFormat("ImplicitAnd: {0}", request.ImplicitAnd).AppendLine();

            Log.WriteInfo(logMessageBuilder.ToString());

            return;
        }

        /// <summary>
        /// The full-text variant logs fewer fields. PagingInfo is always set here because
        /// FullTextQuery builds it before calling this.
        /// </summary>
        protected void LogRequest(FullTextQueryRequest request)
        {
            StringBuilder logMessageBuilder = new StringBuilder();

            logMessageBuilder.AppendFormat("QueryText: {0}", request.QueryText).AppendLine();
            logMessageBuilder.AppendFormat("PagingInfo.StartRow: {0}", request.PagingInfo.StartRow).AppendLine();
            logMessageBuilder.AppendFormat("PagingInfo.RecordsPerPage: {0}", request.PagingInfo.RecordsPerPage).AppendLine();
            logMessageBuilder.AppendFormat("EnableStemming: {0}", request.EnableStemming).AppendLine();
            logMessageBuilder.AppendFormat("ImplicitAnd: {0}", request.ImplicitAnd).AppendLine();

            Log.WriteInfo(logMessageBuilder.ToString());

            return;
        }

    }
}
