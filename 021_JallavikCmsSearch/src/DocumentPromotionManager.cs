/*
 * Sends document promotions for a search profile to a search helper web service on the local
 * machine. A shared request-info provider is fetched once for the type. It supplies the connection
 * string from which each instance takes the database server and database name.
 * AddDocumentPromotion maps the profile into a proxy request, adds those two database fields and
 * sends it through a proxy, which is closed afterwards whether or not the call succeeded.
 * AddKeywordDocumentPromotion wraps one promotion under one keyword in a new profile and passes it
 * to AddDocumentPromotion, so both entry points reach the service the same way.
 */
namespace Jallavik.Cms.Search
{
    using System;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System.Net;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Interfaces.Search.SearchProfiles;

    using SearchRequestService = global::Jallavik.Cms.Search.Proxies.SearchRequestService;

    /// <summary>
    /// Document Promotion Manager.
    /// </summary>
    public class DocumentPromotionManager : IDocumentPromotionManager
    {
        /// <summary>
        /// The format of the service endpoint.
        /// </summary>
        private const string ServiceEndpointFormat = "http://{0}:{1}/JallavikSearchServerHelperService/SearchRequestService.svc";

        /// <summary>
        /// Built on the first read of ServiceEndpoint, then reused for the life of this instance.
        /// </summary>
        private string _serviceEndpoint;

        /// <summary>
        /// DataSource from the request's connection string, read at construction and copied into
        /// every AddDocumentPromotionRequest this instance sends.
        /// </summary>
        private string _databaseServer;

        /// <summary>
        /// InitialCatalog from the same connection string, sent alongside the server name in every
        /// request.
        /// </summary>
        private string _databaseName;

        /// <summary>
        /// The default service endpoint port.
        /// </summary>
        private const string DefaultServiceEndpointPort = "8732";

        /// <summary>
        /// The request information provider.
        /// </summary>
        private static IRequestInfoProvider _requestInfoProvider;

        /// <summary>
        /// Initializes static members of the <see cref="DocumentPromotionManager" /> class.
        /// </summary>
        static DocumentPromotionManager()
        {
            // Runs once before the type is first used, so every instance shares this provider and
            // reads request information through it.
            _requestInfoProvider = ObjectFactory.GetRequestInfoProvider();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DocumentPromotionManager"/> class.
        /// </summary>
        public DocumentPromotionManager()
        {
            // The connection string is read when the instance is built, so the instance keeps the
            // database of the request that created it. SqlConnectionStringBuilder throws
            // ArgumentException for a malformed string, which makes construction fail.
            SqlConnectionStringBuilder connectionStringBuilder =  new SqlConnectionStringBuilder(_requestInfoProvider.GetRequestInformation().ConnectionString);
            _databaseServer = connectionStringBuilder.DataSource;
            _databaseName = connectionStringBuilder.InitialCatalog;
        }

        /// <summary>
        /// Gets the service endpoint.
        /// </summary>
        private string ServiceEndpoint
        {
            get 
            {
                if (string.IsNullOrEmpty(_serviceEndpoint))
                {
                    _serviceEndpoint = string.Format(ServiceEndpointFormat, Dns.GetHostName(), DefaultServiceEndpointPort);
                }

                return _serviceEndpoint;
            }
        }

        /// <summary>
        /// The add document promotion.
        /// </summary>
        /// <param name="profile">
        /// The profile.
        /// </param>
        public void AddDocumentPromotion(SearchProfile profile)
        {
            Log.WriteInfo("SearchServerCrawler: REQUESTING AddDocumentPromotion");
            SearchRequestService.ISearchRequestService proxy = null;

            // Failures are logged and rethrown, so callers learn that the promotion was not sent.
            try
            {
                // Creating the proxy inside the try means a failure here is logged like any other,
                // and the finally block still runs.
                proxy = SearchRequestServiceFactory.Create(this.ServiceEndpoint);
          
                // MapDocumentPromotionRequest does not set the database fields, so they must be
                // filled in here, after mapping and before the service call.
                SearchRequestService.AddDocumentPromotionRequest request = this.MapDocumentPromotionRequest(profile);
                request.DatabaseServer = _databaseServer;
                request.DatabaseName = _databaseName;
                proxy.AddDocumentPromotion(request);                
            }
            catch (Exception ex)
            {
                Log.WriteError(ex);
                // A bare throw keeps the original exception and its stack trace for the caller.
                throw;
            }
            finally
            {
                // Runs on both success and failure, including when Create threw and proxy is still
                // null.
                SearchRequestServiceFactory.Close(proxy);
            }
        }

        /// <summary>
        /// The Add Keyword Document Promotion.
        /// </summary>
        /// <param name="name">
        /// The name.
        /// </param>
        /// <param name="keyword">
        /// The keyword.
        /// </param>
        /// <param name="promotion">
        /// The promotion.
        /// </param>
        public void AddKeywordDocumentPromotion(string name, string keyword, IPromotion promotion)
        {
            Log.WriteInfo("SearchServerCrawler: REQUESTING AddDocumentPromotion");
            SearchRequestService.ISearchRequestService proxy = null;

            try
            {
                // Builds a one-keyword profile: the keyword term gets a single promotion, and the
                // profile name is the only other field set.
                List<IPromotion> promotions = new List<IPromotion>();
                promotions.Add(promotion);
                KeywordProfile kwProfile = new KeywordProfile(keyword, null, promotions);
                HashSet<IKeywordProfile> kwProfiles = new HashSet<IKeywordProfile>();
                kwProfile.Promotions = promotions;
                kwProfiles.Add(kwProfile);              
                SearchProfile sp = new SearchProfile();
                sp.Name =  name;
                sp.KeywordProfiles = kwProfiles;
                // Errors inside AddDocumentPromotion are logged there and rethrown, so this catch
                // sees them as well as errors from building the profile.
                this.AddDocumentPromotion(sp);
            }
            catch (Exception ex)
            {
                Log.WriteError(ex);
                // A bare throw keeps the original exception for the caller, after this second log
                // entry.
                throw;
            }
            finally
            {
                SearchRequestServiceFactory.Close(proxy);
            }
        }

        /// <summary>
        /// Copies a domain SearchProfile into the proxy request types in this order: user profiles,
        /// then keyword profiles with their promotions and promoted content, then profile-level
        /// promotions. Each interface item is cast to its concrete class, so an item of any other
        /// implementing type throws InvalidCastException.
        /// </summary>
        private SearchRequestService.AddDocumentPromotionRequest MapDocumentPromotionRequest(SearchProfile sp)
        {
            SearchRequestService.AddDocumentPromotionRequest request = new SearchRequestService.AddDocumentPromotionRequest();
            request.Profile = new SearchRequestService.SearchProfile();
            request.Profile.Id = sp.Id;
            request.Profile.Name = sp.Name;
            List<SearchRequestService.UserProfile> addUP = new List<SearchRequestService.UserProfile>();
            foreach (Interfaces.Search.SearchProfiles.IUserProfile up in sp.UserProfiles)
            {
                // Both Id and Name of the proxy user profile are filled from u.Name.
                Jallavik.Cms.Interfaces.Search.SearchProfiles.UserProfile  u  = (Jallavik.Cms.Interfaces.Search.SearchProfiles.UserProfile)up;
                addUP.Add(new SearchRequestService.UserProfile
                {
                    Id = u.Name,
                    Name = u.Name
                });               
            }
            request.Profile.UserProfiles = addUP;

            List<SearchRequestService.KeywordProfile> addKP = new List<SearchRequestService.KeywordProfile>();
            List<SearchRequestService.Promotion> addProm = new List<SearchRequestService.Promotion>();
            List<SearchRequestService.PromotedContent> addPC = new List<SearchRequestService.PromotedContent>();
            // Example: keyword k with promotion A holding two URLs and promotion B holding one URL
            // yields KeywordProfile{Term = k, Promotions = [A with 2 contents, B with 1 content]}.
            foreach (Interfaces.Search.SearchProfiles.KeywordProfile kp in sp.KeywordProfiles)
            {
                  foreach (IPromotion ip in kp.Promotions)
                {
                    Jallavik.Cms.Interfaces.Search.SearchProfiles.Promotion p = (Jallavik.Cms.Interfaces.Search.SearchProfiles.Promotion)ip;
                    foreach (IPromotedContent pi in p.PromotedContent)
                    {
                        Jallavik.Cms.Interfaces.Search.SearchProfiles.PromotedContent pc = (Jallavik.Cms.Interfaces.Search.SearchProfiles.PromotedContent)pi;
                        addPC.Add(new SearchRequestService.PromotedContent
                            {
                                Id = pc.Id,
                                Url = pc.Url
                            });    
                    }

                    addProm.Add(new SearchRequestService.Promotion
                    {
                        Id = p.Id,
                        Name = p.Name,
                        Boost = p.Boost,
                        PromotedContent = addPC
                    });

                    // Each proxy Promotion keeps a reference to addPC, so a fresh list is needed
                    // before the next promotion. Reusing the list would append the next
                    // promotion's content to this one as well.
                    addPC = new List<SearchRequestService.PromotedContent>();

                }

                addKP.Add(new SearchRequestService.KeywordProfile
                {
                     Term = kp.Term,
                     Promotions = addProm
                });

                // The KeywordProfile just added holds addProm by reference, so the next keyword
                // profile needs its own new list.
                addProm = new List<SearchRequestService.Promotion>();
            }

            request.Profile.KeywordProfiles = addKP;

            addProm = new List<SearchRequestService.Promotion>();
            // Profile-level promotions, which are not tied to a keyword, are mapped the same way,
            // with addPC reset after each promotion.
            foreach (IPromotion ip in sp.Promotions)
            {
                Jallavik.Cms.Interfaces.Search.SearchProfiles.Promotion p = (Jallavik.Cms.Interfaces.Search.SearchProfiles.Promotion)ip;
                foreach (IPromotedContent pi in p.PromotedContent)
                {
                    Jallavik.Cms.Interfaces.Search.SearchProfiles.PromotedContent pc = (Jallavik.Cms.Interfaces.Search.SearchProfiles.PromotedContent)pi;
                    addPC.Add(new SearchRequestService.PromotedContent
                    {
                        Id = pc.Id,
                        Url = pc.Url
                    });    
                }

                addProm.Add(new SearchRequestService.Promotion
                {
                    Id = p.Id,
                    Name = p.Name,
                    Boost = p.Boost,
                    PromotedContent = addPC
                });

                addPC = new List<SearchRequestService.PromotedContent>();
            }

            request.Profile.Promotions = addProm;

            return request;
        }
    }
}
