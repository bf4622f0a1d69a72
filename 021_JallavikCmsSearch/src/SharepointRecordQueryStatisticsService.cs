/*
 * Records which search result a user picked by validating a statistics record, copying it onto the
 * publisher-proxy types and posting it as JSON over NTLM-authenticated HTTP to the endpoint named
 * in the search settings' extended configuration. The other public methods fill parts of such a
 * record from the current request: the user, the crawler's content source, the culture, and a
 * relative form of a quick link. PublishStatistics calls Validate before
 * MapServiceStatisticsRequest, so most fields the mapping reads have already been checked for
 * blanks and ranges. Failures before the call are logged and rethrown unchanged. Failures during
 * the call are logged and wrapped in PublishStatisticsException.
 */
namespace Jallavik.Cms.Search
{
    using System;
    using System.ServiceModel;
    using System.ServiceModel.Description;
    using System.ServiceModel.Web;
    using System.Net;
    using System.Security.Principal;
    using Jallavik.Cms.Search.Contracts;
    using Jallavik.Cms.Search.QueryStatistics;

    /// <summary>
    /// This class is used to call the query statistics service to log the search statistics.
    /// </summary>
    public class SharepointRecordQueryStatisticsService : IRecordQueryStatisticsHelperService
    {
        /// <summary>
        /// Identifies the user from the current request. If no request information is available, it
        /// returns a SearchUserInfo whose fields keep their default values, not null.
        /// </summary>
        public SearchUserInfo GetSearchUserInfo()
        {
            SearchUserInfo retrVal = new SearchUserInfo();
            Jallavik.Cms.Common.EkRequestInformation requestInfo = Jallavik.Cms.ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            if (requestInfo != null)
            {
                retrVal.Id = requestInfo.UserId;
                retrVal.UserName = requestInfo.LoggedInUsername;
            }
            return retrVal;
        }

        /// <summary>
        /// Names the content source from the state reported by a new SearchServerCrawler. A null
        /// state leaves Name at its default, and the caller still gets an object.
        /// </summary>
        public ContentSourceData GetContentSourceData()
        {
            ContentSourceData retrVal = new ContentSourceData();
            SearchServerCrawler crawler = new SearchServerCrawler();
            Jallavik.Cms.Search.Proxies.SearchRequestService.ServerState contentSource = crawler.GetState();
            if (contentSource != null)
            {
                retrVal.Name = contentSource.ContentSourceName;
            }
            return retrVal;
        }

        /// <summary>
        /// Returns relative links unchanged. It passes absolute URLs to QuickLinkBuilder, together
        /// with the staging and production domains of the folder identified by siteId.
        /// </summary>
        public string GetRelativeQuickLink(string quicklink, long siteId)
        {
            Uri temp;

            if (Uri.TryCreate(quicklink, UriKind.Relative, out temp))
            {
                // not a url; it is just a quick link
                return quicklink;
            }

            Jallavik.Cms.Common.EkRequestInformation requestInfo = Jallavik.Cms.ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            // The siteId is looked up as a folder, because that folder carries the staging and
            // production domains the builder needs to strip the host part.
            Jallavik.Cms.FolderData folderData = Jallavik.Cms.ObjectFactory.GetFolder().GetItem(siteId, false);

            if (folderData != null)
            {
                return Jallavik.Cms.Framework.Search.QuickLinkBuilder.GetRelativeQuicklink(quicklink, siteId, requestInfo, folderData.DomainStaging, folderData.DomainProduction);
            }

            // some how the relative url is failed to extract, so return the quicklink as it is.
            return quicklink;
        }

        /// <summary>
        /// Builds the culture from the request's content language: the numeric language id is
        /// stored as-is, and the culture string is the XmlLang of the matching locale.
        /// </summary>
        public Jallavik.Cms.Search.QueryStatistics.CultureInfo GetSearchCultureInfo()
        {
            Jallavik.Cms.Search.QueryStatistics.CultureInfo cultureInfo = new Jallavik.Cms.Search.QueryStatistics.CultureInfo();
            Jallavik.Cms.Common.EkRequestInformation requestInfo = Jallavik.Cms.ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            Jallavik.Cms.Localization.LocaleData locale = Jallavik.Cms.ObjectFactory.GetLocaleManager(requestInfo).GetItem(requestInfo.ContentLanguage);
            cultureInfo.LanguageId = requestInfo.ContentLanguage;
            cultureInfo.Culture = locale.XmlLang;
            return cultureInfo;
        }

        /// <summary>
        /// Returns the XmlLang of the locale found for the current request's content language.
        /// </summary>
        public string GetSearchCulture(int languageId)
        {
            new Jallavik.Cms.Search.QueryStatistics.CultureInfo();
            Jallavik.Cms.Common.EkRequestInformation requestInfo = Jallavik.Cms.ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            Jallavik.Cms.Localization.LocaleData locale = Jallavik.Cms.ObjectFactory.GetLocaleManager(requestInfo).GetItem(requestInfo.ContentLanguage);
            return locale.XmlLang;
        }
        /// <summary>
        /// Call the query statistics service to log the search statistics.
        /// </summary>
        /// <param name="statistics">It contains the request search index's search server and other search statistics.</param>
        /// <returns>The status and code returned by the query statistics service.</returns>
        public PublishStatusResponse PublishStatistics(SearchStatistics statistics)
        {
            // Returned as-is when any of the three values checked below is null, so a caller can
            // get a response with unset Status and Code and no exception.
            PublishStatusResponse retrVal = new PublishStatusResponse();
            Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.SearchStatistics serviceData = null;
            SearchExtendedConfiguration searchExtendedConfigurationData = null;
            SearchSettingsData searchSetting = null;

            try
            {
                // Validation runs first so the mapping below works on a record whose culture,
                // query, page, and result-item fields have passed the range and blank checks.
                Validate(statistics);

                serviceData = MapServiceStatisticsRequest(statistics);
                searchSetting = Jallavik.Cms.ObjectFactory.GetSearchSettings(Jallavik.Cms.ObjectFactory.GetRequestInfoProvider().GetRequestInformation()).GetItem();
                // The statistics endpoint URL comes from the XML in the extended configuration,
                // not from the main search settings fields.
                searchExtendedConfigurationData = SearchExtendedConfiguration.FromXml(searchSetting.ExtendedConfiguration);
            }
            catch (Exception e)
            {
                Jallavik.Cms.Instrumentation.Log.WriteInfo("SharepointRecordQueryStatisticsService: Exception validating/mapping SearchStatistics: " + e.Message);
                // Validation and mapping errors reach the caller as their original exception type,
                // after being logged. They are not wrapped like the errors from the call below.
                throw e;
            }

            try
            {
                if ((serviceData != null) && (searchSetting != null) && (searchExtendedConfigurationData != null))
                {
                    // A missing or malformed endpoint string makes this constructor throw. The
                    // outer catch then reports it as a PublishStatisticsException.
                    Uri endpointAddress = new Uri(searchExtendedConfigurationData.QueryStatisticsServiceEndpoint);

                    // The provider's admin account, not the signed-in user, authenticates to the
                    // statistics service.
                    NetworkCredential userCredentials = new NetworkCredential(searchSetting.Provider.AdminCredentials.Username, searchSetting.Provider.AdminCredentials.Password, searchSetting.Provider.AdminCredentials.Domain);
                    var webBinding = new WebHttpBinding();
                    // TransportCredentialOnly sends NTLM credentials at the HTTP transport level
                    // without requiring SSL, so the endpoint can be a plain http address.
                    webBinding.Security.Mode = WebHttpSecurityMode.TransportCredentialOnly;
                    webBinding.Security.Transport.ClientCredentialType = System.ServiceModel.HttpClientCredentialType.Ntlm;

                    var clientCreds = new ClientCredentials();
                    // Impersonation level None is set on the replacement behavior added below. It
                    // is not set on the factory's own Credentials object.
                    clientCreds.Windows.AllowedImpersonationLevel = TokenImpersonationLevel.None;
                    clientCreds.Windows.ClientCredential = userCredentials;

                    WebChannelFactory<Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.ISearchStatsPublisher> statsChannelFactory = new WebChannelFactory<Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.ISearchStatsPublisher>(webBinding, endpointAddress)
                    {
                        Credentials = { Windows = { ClientCredential = userCredentials } }
                    };

                    // The factory already carries a ClientCredentials behavior, the one populated
                    // by the initializer above. The behaviors collection holds one entry per type,
                    // so that entry must be removed before clientCreds can be added. Adding it
                    // without the removal would throw.
                    var behaviorClientCreds = statsChannelFactory.Endpoint.Behaviors.Find<ClientCredentials>();
                    // Wrapped body style with JSON in both directions makes requests and responses
                    // go as JSON objects whose members are named after the operation's parameters.
                    statsChannelFactory.Endpoint.Behaviors.Add(
                        new WebHttpBehavior()
                        {
                            DefaultBodyStyle = WebMessageBodyStyle.Wrapped,
                            DefaultOutgoingResponseFormat = WebMessageFormat.Json,
                            DefaultOutgoingRequestFormat = WebMessageFormat.Json
                        });
                    statsChannelFactory.Endpoint.Behaviors.Remove(behaviorClientCreds);
                    statsChannelFactory.Endpoint.Behaviors.Add(clientCreds);

                    var channel = statsChannelFactory.CreateChannel();

                    // The channel and factory are released after the call, whether it succeeds or throws.
                    try
                    {
                        // Status and Code are copied only after a successful call. If Publish
                        // throws, retrVal is never returned because the outer catch rethrows.
                        var response = channel.Publish(serviceData);

                        retrVal.Status = response.Status;
                        retrVal.Code = response.Code;

                        Jallavik.Cms.Instrumentation.Log.WriteInfo("SharepointRecordQueryStatisticsService:PublishStatistics - Returned Code/Status " + retrVal.Code.ToString() + "/" + retrVal.Status);
                    }
                    finally
                    {
                        ((IClientChannel)channel).Abort();
                        // Abort is used rather than Close, so teardown does not wait on or throw
                        // from a graceful shutdown.
                        statsChannelFactory.Abort();
                    }
                }
            }
            catch (Exception e)
            {
                Jallavik.Cms.Instrumentation.Log.WriteInfo("SharepointRecordQueryStatisticsService:PublishStatistics - Encountered Exception : " + e.Message);
                // Only the message of the caught exception is carried into
                // PublishStatisticsException. The original exception type is not kept.
                throw new PublishStatisticsException(e.Message);
            }

            return retrVal;
        }

        /// <summary>
        /// Copies each nested part of the internal record into a new proxy object, field by field.
        /// Ids and site ids become strings, and enums are converted by name.
        /// </summary>
        private Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.SearchStatistics MapServiceStatisticsRequest(Jallavik.Cms.Search.QueryStatistics.SearchStatistics item)
        {
            Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.SearchStatistics retrVal = new Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.SearchStatistics();

            retrVal.CultureInfo = new Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.CultureInfo()
            {
                LanguageId = item.CultureInfo.LanguageId,
                Culture = item.CultureInfo.Culture
            };

            retrVal.QueryInfo = new Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.SearchQueryInfo()
            {
                QueryId = item.QueryInfo.QueryId,
                ExactPhrase = item.QueryInfo.ExactPhrase,
                QueryText = item.QueryInfo.QueryText,
                RequestedResultOffset = item.QueryInfo.RequestedResultOffset,
                RequestedResultSetSize = item.QueryInfo.RequestedResultSetSize,
                SearchType = MapSearchType(item.QueryInfo.SearchType),
                SessionId = item.QueryInfo.SessionID,
                WithAllWords = item.QueryInfo.WithAllWords,
                WithAnyWord = item.QueryInfo.WithAnyWord,
                WithoutWords = item.QueryInfo.WithoutWords
            };

            retrVal.ResultInfo = new Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.SearchResultInfo()
            {
                SuggestedResultCount = item.ResultInfo.SuggestedResultCount,
                TotalHits = item.ResultInfo.TotalHits,
                ResultsPageInfo = new Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.PageInfo()
                {
                    CurrentPageIndex = item.ResultInfo.ResultsPageInfo.CurrentPageIndex,
                    PageSize = item.ResultInfo.ResultsPageInfo.PageSize,
                    NumberOfPages = item.ResultInfo.ResultsPageInfo.NumberOfPages,
                    PageStartOffset = item.ResultInfo.ResultsPageInfo.PageStartOffset
                }
            };

            retrVal.ResultItem = new Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.SearchResultItem()
            {
                CultureInfo = new Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.CultureInfo()
                {
                    Culture = item.ResultItem.CultureInfo.Culture,
                    LanguageId = item.ResultItem.CultureInfo.LanguageId
                },
                Id = item.ResultItem.Id.ToString(),
                Rank = item.ResultItem.Rank,
                RelativeUrl = item.ResultItem.RelativeUrl,
                ResultItemType = (Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.ResultItemType)Enum.Parse(typeof(Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.ResultItemType), item.ResultItem.ResultItemType.ToString(), true),
                SiteId = item.ResultItem.SiteId.ToString(),
                Title = item.ResultItem.Title,
                Url = item.ResultItem.Url
            };

            // Built as a new list so the proxy record holds its own mapped items in the same order
            // as the input.
            var unselected = new System.Collections.Generic.List<Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.SearchResultItem>();

            foreach (Jallavik.Cms.Search.QueryStatistics.SearchResultItem oItem in item.UnselectedResultItems)
            {
                unselected.Add(new Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.SearchResultItem()
                {
                    CultureInfo = new Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.CultureInfo()
                    {
                        Culture = oItem.CultureInfo.Culture,
                        LanguageId = oItem.CultureInfo.LanguageId
                    },
                    Id = oItem.Id.ToString(),
                    Rank = oItem.Rank,
                    RelativeUrl = oItem.RelativeUrl,
                    ResultItemType = (Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.ResultItemType)Enum.Parse(typeof(Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.ResultItemType), oItem.ResultItemType.ToString(), true),
                    SiteId = oItem.SiteId.ToString(),
                    Title = oItem.Title,
                    Url = oItem.Url
                });
            }
            retrVal.UnselectedResultItems = unselected;

            retrVal.UserWhoSelected = new Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.SearchUserInfo()
            {
                Id = item.UserWhoSelected.Id,
                UserName = item.UserWhoSelected.UserName
            };

            retrVal.ContentSourceData = new Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.ContentSource()
            {
                Name = item.ContentSourceData.Name
            };

            retrVal.TimeOfSelection = item.TimeOfSelection;

            retrVal.SelectionSourceUrl = item.SelectionSourceUrl;

            return retrVal;
        }

        /// <summary>
        /// Two-way mapping: Web maps to Web, and every other internal search type maps to Site.
        /// </summary>
        private Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.SearchType MapSearchType(Jallavik.Cms.Search.QueryStatistics.SearchType type)
        {
            if (type == Jallavik.Cms.Search.QueryStatistics.SearchType.Web)
            {
                return Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.SearchType.Web;
            }
            else
            {
                return Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService.SearchType.Site;
            }
        }

        /// <summary>
        /// Throws a plain Exception at the first failed rule. The checks run in the order below, so
        /// the message names only the first problem found.
        /// </summary>
        private void Validate(Jallavik.Cms.Search.QueryStatistics.SearchStatistics item)
        {
            if (item == null)
            {
                throw new Exception("Input SearchStatistics parameter is null");
            }

            // The culture needs both a non-blank string and a positive language id. For example,
            // "en-US" with id 0 is rejected.
            if ((string.IsNullOrWhiteSpace(item.CultureInfo.Culture)) || (item.CultureInfo.LanguageId <= 0))
            {
                throw new Exception("Invalid SearchStatistics.CultureInfo object");
            }

            // Rejected only when every query field is blank. One non-blank field among text,
            // all-words, any-word, exact phrase or without-words is enough.
            if (
                (string.IsNullOrWhiteSpace(item.QueryInfo.QueryText)) &&
                (string.IsNullOrWhiteSpace(item.QueryInfo.WithAllWords)) &&
                (string.IsNullOrWhiteSpace(item.QueryInfo.WithAnyWord)) &&
                (string.IsNullOrWhiteSpace(item.QueryInfo.ExactPhrase)) &&
                (string.IsNullOrWhiteSpace(item.QueryInfo.WithoutWords))
                )
            {
                throw new Exception("SearchStatistics.QueryInfo object: Query text not found");
            }

            // Offset zero is allowed and negatives are rejected. The requested set size must be at
            // least one.
            if (item.QueryInfo.RequestedResultOffset < 0)
            {
                throw new Exception("Invalid QueryInfo.RequestedResultOffset found");
            }

            if (item.QueryInfo.RequestedResultSetSize < 1)
            {
                throw new Exception("Invalid QueryInfo.RequestedResultSetSize found");
            }

            if (string.IsNullOrWhiteSpace(item.SelectionSourceUrl))
            {
                throw new Exception("SearchStatistics.SelectionSourceUrl is not set");
            }

            // The selected page must describe at least one hit. For example, PageSize 10,
            // NumberOfPages 1, TotalHits 1 passes, and TotalHits 0 is rejected.
            if (
                (item.ResultInfo.ResultsPageInfo.PageSize < 1) ||
                (item.ResultInfo.ResultsPageInfo.NumberOfPages < 1) ||
                (item.ResultInfo.TotalHits < 1)
                )
            {
                throw new Exception("Invalid Page information found in SearchStatistics.ResultsPageInfo");
            }

            // The selected item needs a URL, a title, a relative URL, and an id and rank of at
            // least one.
            if (
                (string.IsNullOrWhiteSpace(item.ResultItem.Url)) ||
                (string.IsNullOrWhiteSpace(item.ResultItem.Title)) ||
                (string.IsNullOrWhiteSpace(item.ResultItem.RelativeUrl)) ||
                (item.ResultItem.Id < 1) ||
                (item.ResultItem.Rank < 1)
                )
            {
                throw new Exception("Invalid result item information found in SearchStatistics.ResultItem");
            }

            // With exactly one hit the unselected list may be empty, because the one hit is the
            // selected item. With TotalHits 5 and no unselected items, the record is rejected.
            if ((item.ResultInfo.TotalHits > 1) && (item.UnselectedResultItems.Count <= 0))
            {
                throw new Exception("SearchStatistics.UnselectedResultItems cannot be null or empty");
            }

            // Collects every unselected item that fails the same rules as the selected item, so a
            // single bad entry rejects the whole record.
            var invaliduris = item.UnselectedResultItems.FindAll(
                    delegate(Jallavik.Cms.Search.QueryStatistics.SearchResultItem s)
                    {
                        return
                            (string.IsNullOrWhiteSpace(s.Url)) ||
                            (string.IsNullOrWhiteSpace(s.Title)) ||
                            (string.IsNullOrWhiteSpace(s.RelativeUrl)) ||
                            (s.Id < 1) ||
                            (s.Rank < 1);
                    });

            if ((invaliduris != null) && (invaliduris.Count > 0))
            {
                throw new Exception("Invalid unselected result item information found in SearchStatistics.UnselectedResultItems");
            }
        }
    }
}
