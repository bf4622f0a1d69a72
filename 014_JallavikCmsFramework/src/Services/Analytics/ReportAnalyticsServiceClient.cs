/*
 * Exposes the IAnalytics reporting interface by forwarding every call to ServiceInstance, the
 * IAnalytics instance supplied by the ServiceClient<IAnalytics> base. Both constructors give that
 * base the name ReportAnalyticsService.svc. Each method passes its arguments through in the same
 * order and returns the result as is. Nothing on this side checks, caches, converts or catches
 * anything, so nulls, empty date ranges and exceptions reach the caller exactly as the service end
 * produces them. Most report methods come in pairs: one takes a provider name and the other leaves
 * it out. Unlike the call-to-action client in this document, no method here calls CloseService
 * after forwarding.
 */
#region Using

using System;
using System.Collections.Generic;
using System.ComponentModel;
using Jallavik.Cms.Analytics;
using Jallavik.Cms.Analytics.Provider;
using Jallavik.Cms.Analytics.Providers;
using Jallavik.Cms.Analytics.Reporting;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Calendar;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Interfaces.Analytics.Provider;
using Jallavik.Cms.Framework.Analytics;
using Microsoft.Practices.Unity;

#endregion

namespace Jallavik.Cms.Framework.Services.Analytics
{
    #region Class : AnalyticsServiceClient

    /// <summary>
    /// EditorBrowsableState.Never hides the class from IntelliSense listings in editors, but the
    /// class stays public and callable like any other type.
    /// </summary>
    [EditorBrowsable ( EditorBrowsableState.Never )]
    public class ReportAnalyticsServiceClient : ServiceClient<IAnalytics>, IAnalytics
    {
        #region Constructors

        /// <summary>
        ///     The default constructor.
        /// </summary>
        [InjectionConstructor]
        public ReportAnalyticsServiceClient () : base("ReportAnalyticsService.svc")
        {
        }

        /// <summary>
        ///     The parameterized constructor.
        /// </summary>
        public ReportAnalyticsServiceClient ( string authenticationToken ) : base("ReportAnalyticsService.svc",
                                                                             authenticationToken)
        {
        }

        #endregion //Constructors

        #region Public Methods

        /// <summary>
        /// Returns whatever IAnalytics object the service hands back for the given request
        /// information, not this client and not a new wrapper around it, so later calls on the
        /// result go wherever that object sends them.
        /// </summary>
        public IAnalytics CloneAnalytics(EkRequestInformation requestInformation)
        {
            // requestInformation is passed as given; a null here is not caught on this side.
            return ServiceInstance.CloneAnalytics(requestInformation);
        }
        /// <summary>
        /// Both GetVersionDates overloads take the base history id before the comparison history
        /// id, and both are long, so a swap at a call site compiles silently and asks the service
        /// for the reverse comparison.
        /// </summary>
        public VersionCompare GetVersionDates(long itemId, long baseHistoryId, long comparisonHistoryId
           )
        {
            // The arguments go to the matching three-id overload on the service instance, in the
            // same order they were received.
            return ServiceInstance.GetVersionDates(itemId, baseHistoryId, comparisonHistoryId
               );
        }

        /// <summary>
        /// Adds itemLanguage between the item id and the history ids; with four arguments this
        /// overload is chosen over the three-id one, even though an int argument could also widen
        /// to long.
        /// </summary>
        public VersionCompare GetVersionDates(long itemId, int itemLanguage, long baseHistoryId, long comparisonHistoryId
           )
        {
            // Forwards to the four-argument overload on the service instance, so the language
            // value reaches the service unchanged.
            return ServiceInstance.GetVersionDates(itemId, itemLanguage, baseHistoryId, comparisonHistoryId
               );
        }
        /// <summary>
        /// Named-provider form of the locations report: the provider string is not validated here,
        /// so null, an empty string or an unknown name goes to the service as is.
        /// </summary>
        public AnalyticsReportData GetLocations ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            // startDate and endDate are passed without any check that start comes before end; how
            // an inverted or empty range is handled is up to the service.
            return ServiceInstance.GetLocations(provider, startDate, endDate, criteria);
        }
        /// <summary>
        /// Provider-less form: only the range and criteria are sent, so which provider answers is
        /// decided on the service side, not here.
        /// </summary>
        public AnalyticsReportData GetLocations ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetLocations(startDate, endDate, criteria);
        }

        /// <summary>
        /// Same named-provider pattern as GetLocations, used for the new-versus-returning visitors
        /// report; the criteria object goes through unchanged and may be null.
        /// </summary>
        public AnalyticsReportData GetNewVsReturningVisitors ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetNewVsReturningVisitors(provider, startDate, endDate, criteria);
        }
        /// <summary>
        /// Provider-less counterpart of the new-versus-returning report; the service chooses the
        /// provider for it.
        /// </summary>
        public AnalyticsReportData GetNewVsReturningVisitors ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetNewVsReturningVisitors(startDate, endDate, criteria);
        }

        /// <summary>
        /// Languages report for a named provider, with arguments forwarded in their received order.
        /// </summary>
        public AnalyticsReportData GetLanguages ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetLanguages(provider, startDate, endDate, criteria);
        }
        /// <summary>
        /// Languages report without a provider name.
        /// </summary>
        public AnalyticsReportData GetLanguages ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetLanguages(startDate, endDate, criteria);
        }

        /// <summary>
        /// The trend methods return TrendReportData instead of AnalyticsReportData; apart from
        /// that, they follow the same provider and provider-less pairing as the other reports.
        /// </summary>
        public TrendReportData GetVisitsTrend ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetVisitsTrend(provider, startDate, endDate, criteria);
        }
        /// <summary>
        /// Visits trend without a provider name; the date range is forwarded unchanged.
        /// </summary>
        public TrendReportData GetVisitsTrend ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetVisitsTrend(startDate, endDate, criteria);
        }

        /// <summary>
        /// Unique-visitor trend for a named provider; no counting or de-duplication happens on this
        /// side.
        /// </summary>
        public TrendReportData GetAbsoluteUniqueVisitorsTrend ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetAbsoluteUniqueVisitorsTrend(provider, startDate, endDate, criteria);
        }
        /// <summary>
        /// Provider-less unique-visitor trend.
        /// </summary>
        public TrendReportData GetAbsoluteUniqueVisitorsTrend ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetAbsoluteUniqueVisitorsTrend(startDate, endDate, criteria);
        }

        /// <summary>
        /// Page-view trend for a named provider.
        /// </summary>
        public TrendReportData GetPageViewsTrend ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetPageViewsTrend(provider, startDate, endDate, criteria);
        }
        /// <summary>
        /// Provider-less page-view trend.
        /// </summary>
        public TrendReportData GetPageViewsTrend ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetPageViewsTrend(startDate, endDate, criteria);
        }

        /// <summary>
        /// Average page-view trend; the averaging is done by the service, not here.
        /// </summary>
        public TrendReportData GetAveragePageViewsTrend ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetAveragePageViewsTrend(provider, startDate, endDate, criteria);
        }
        /// <summary>
        /// Provider-less form of the average page-view trend.
        /// </summary>
        public TrendReportData GetAveragePageViewsTrend ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetAveragePageViewsTrend(startDate, endDate, criteria);
        }

        /// <summary>
        /// Time-on-site trend for a named provider.
        /// </summary>
        public TrendReportData GetTimeOnSiteTrend ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetTimeOnSiteTrend(provider, startDate, endDate, criteria);
        }
        /// <summary>
        /// Provider-less time-on-site trend.
        /// </summary>
        public TrendReportData GetTimeOnSiteTrend ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetTimeOnSiteTrend(startDate, endDate, criteria);
        }

        /// <summary>
        /// Bounce-rate trend for a named provider; the result is returned as produced by the
        /// service.
        /// </summary>
        public TrendReportData GetBounceRateTrend ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetBounceRateTrend(provider, startDate, endDate, criteria);
        }
        /// <summary>
        /// Provider-less bounce-rate trend.
        /// </summary>
        public TrendReportData GetBounceRateTrend ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetBounceRateTrend(startDate, endDate, criteria);
        }

        /// <summary>
        /// Generic trend entry point: the report is chosen by the ReportType value instead of by
        /// method name, and that value is forwarded untouched, so an unsupported value is left for
        /// the service to handle.
        /// </summary>
        public TrendReportData GetReportTrend ( string provider, ReportType reportName, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetReportTrend(provider, reportName, startDate, endDate, criteria);
        }
        /// <summary>
        /// Provider-less generic trend, again selected by ReportType.
        /// </summary>
        public TrendReportData GetReportTrend ( ReportType reportName, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetReportTrend(reportName, startDate, endDate, criteria);
        }

        /// <summary>
        /// Browser breakdown for a named provider.
        /// </summary>
        public AnalyticsReportData GetBrowsers ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetBrowsers(provider, startDate, endDate, criteria);
        }
        /// <summary>
        /// Provider-less browser breakdown.
        /// </summary>
        public AnalyticsReportData GetBrowsers ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetBrowsers(startDate, endDate, criteria);
        }

        /// <summary>
        /// Operating-system breakdown for a named provider.
        /// </summary>
        public AnalyticsReportData GetOperatingSystems ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetOperatingSystems(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetOperatingSystems ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetOperatingSystems(startDate, endDate, criteria);
        }

        /// <summary>
        /// Platform breakdown; like its neighbours, it is a single forwarding call.
        /// </summary>
        public AnalyticsReportData GetPlatforms ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetPlatforms(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetPlatforms ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetPlatforms(startDate, endDate, criteria);
        }

        /// <summary>
        /// Screen-colour breakdown for a named provider.
        /// </summary>
        public AnalyticsReportData GetScreenColors ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetScreenColors(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetScreenColors ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetScreenColors(startDate, endDate, criteria);
        }

        /// <summary>
        /// Screen-resolution breakdown for a named provider.
        /// </summary>
        public AnalyticsReportData GetScreenResolutions ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetScreenResolutions(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetScreenResolutions ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetScreenResolutions(startDate, endDate, criteria);
        }

        /// <summary>
        /// Flash-version breakdown for a named provider.
        /// </summary>
        public AnalyticsReportData GetFlashVersions ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetFlashVersions(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetFlashVersions ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetFlashVersions(startDate, endDate, criteria);
        }

        /// <summary>
        /// Java-support breakdown for a named provider.
        /// </summary>
        public AnalyticsReportData GetJavaSupport ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetJavaSupport(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetJavaSupport ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetJavaSupport(startDate, endDate, criteria);
        }

        /// <summary>
        /// Network-location breakdown for a named provider.
        /// </summary>
        public AnalyticsReportData GetNetworkLocations ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetNetworkLocations(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetNetworkLocations ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetNetworkLocations(startDate, endDate, criteria);
        }

        /// <summary>
        /// Hostname breakdown for a named provider.
        /// </summary>
        public AnalyticsReportData GetHostnames ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetHostnames(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetHostnames ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetHostnames(startDate, endDate, criteria);
        }

        /// <summary>
        /// Connection-speed breakdown for a named provider.
        /// </summary>
        public AnalyticsReportData GetConnectionSpeeds ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetConnectionSpeeds(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetConnectionSpeeds ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetConnectionSpeeds(startDate, endDate, criteria);
        }

        /// <summary>
        /// User-defined-value report; the criteria object decides any filtering, and it is sent
        /// unchanged.
        /// </summary>
        public AnalyticsReportData GetUserDefinedValue ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetUserDefinedValue(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetUserDefinedValue ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetUserDefinedValue(startDate, endDate, criteria);
        }

        /// <summary>
        /// Direct-traffic report for a named provider.
        /// </summary>
        public AnalyticsReportData GetDirectTraffic ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetDirectTraffic(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetDirectTraffic ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetDirectTraffic(startDate, endDate, criteria);
        }

        /// <summary>
        /// Referring-sites report for a named provider.
        /// </summary>
        public AnalyticsReportData GetReferringSites ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetReferringSites(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetReferringSites ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetReferringSites(startDate, endDate, criteria);
        }

        /// <summary>
        /// Search-engine report for a named provider.
        /// </summary>
        public AnalyticsReportData GetSearchEngines ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetSearchEngines(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetSearchEngines ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetSearchEngines(startDate, endDate, criteria);
        }

        /// <summary>
        /// Combined traffic-sources report for a named provider.
        /// </summary>
        public AnalyticsReportData GetAllTrafficSources ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetAllTrafficSources(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetAllTrafficSources ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetAllTrafficSources(startDate, endDate, criteria);
        }

        /// <summary>
        /// Keyword report for a named provider.
        /// </summary>
        public AnalyticsReportData GetKeywords ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetKeywords(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetKeywords ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetKeywords(startDate, endDate, criteria);
        }

        /// <summary>
        /// Campaign report for a named provider.
        /// </summary>
        public AnalyticsReportData GetCampaigns ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetCampaigns(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetCampaigns ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetCampaigns(startDate, endDate, criteria);
        }

        /// <summary>
        /// Ad-version report for a named provider.
        /// </summary>
        public AnalyticsReportData GetAdVersions ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetAdVersions(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetAdVersions ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetAdVersions(startDate, endDate, criteria);
        }

        /// <summary>
        /// Generic ranked report: like GetReportTrend it is selected by ReportType, but it returns
        /// AnalyticsReportData instead of a trend.
        /// </summary>
        public AnalyticsReportData GetReportRanked ( string provider, ReportType reportName, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetReportRanked(provider, reportName, startDate, endDate, criteria);
        }
        /// <summary>
        /// Provider-less ranked report selected by ReportType.
        /// </summary>
        public AnalyticsReportData GetReportRanked ( ReportType reportName, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetReportRanked(reportName, startDate, endDate, criteria);
        }

        /// <summary>
        /// Top-content report for a named provider.
        /// </summary>
        public AnalyticsReportData GetTopContent ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetTopContent(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetTopContent ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetTopContent(startDate, endDate, criteria);
        }

        /// <summary>
        /// Content-by-title report for a named provider; the method name's casing is kept because
        /// it must match the interface member it implements.
        /// </summary>
        public AnalyticsReportData GetContentbyTitle ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetContentbyTitle(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetContentbyTitle ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetContentbyTitle(startDate, endDate, criteria);
        }

        /// <summary>
        /// Top landing pages for a named provider.
        /// </summary>
        public AnalyticsReportData GetTopLandingPages ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetTopLandingPages(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetTopLandingPages ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetTopLandingPages(startDate, endDate, criteria);
        }

        /// <summary>
        /// Top exit pages for a named provider.
        /// </summary>
        public AnalyticsReportData GetTopExitPages ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetTopExitPages(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetTopExitPages ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetTopExitPages(startDate, endDate, criteria);
        }

        /// <summary>
        /// Next-page paths for a named provider.
        /// </summary>
        public AnalyticsReportData GetNextPagePaths ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetNextPagePaths(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetNextPagePaths ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetNextPagePaths(startDate, endDate, criteria);
        }

        /// <summary>
        /// The only report method here with neither a provider nor criteria: just the date range is
        /// sent, so there is no paired overload.
        /// </summary>
        public AnalyticsReportData GetCmsSearchTerms ( System.DateTime startDate, System.DateTime endDate )
        {
            return ServiceInstance.GetCmsSearchTerms(startDate, endDate);
        }

        /// <summary>
        /// Content-detail report for a named provider; which content item is meant travels inside
        /// criteria.
        /// </summary>
        public AnalyticsReportData GetContentDetail ( string provider, System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetContentDetail(provider, startDate, endDate, criteria);
        }
        public AnalyticsReportData GetContentDetail ( System.DateTime startDate, System.DateTime endDate, AnalyticsCriteria criteria )
        {
            return ServiceInstance.GetContentDetail(startDate, endDate, criteria);
        }

        /// <summary>
        /// Provider names as returned by the service; the list is not copied here, so the caller
        /// gets the deserialized instance.
        /// </summary>
        public List<string> GetProviderList ()
        {
            return ServiceInstance.GetProviderList();
        }

        /// <summary>
        /// Site list for one provider; the provider name is not checked before the call.
        /// </summary>
        public List<string> GetProviderSiteList ( string provider )
        {
            return ServiceInstance.GetProviderSiteList(provider);
        }

        /// <summary>
        /// Returns the provider's type as a string, not a Type object; contrast GetBeaconData
        /// below, which takes a real Type.
        /// </summary>
        public string GetProviderType ( string providerName )
        {
            return ServiceInstance.GetProviderType(providerName);
        }

        /// <summary>
        /// Site URL for the named provider, returned without any formatting on this side.
        /// </summary>
        public string GetProviderSiteURL ( string provider )
        {
            return ServiceInstance.GetProviderSiteURL(provider);
        }

        /// <summary>
        /// Takes no arguments; the tracking code path comes entirely from the service.
        /// </summary>
        public string GetTrackingCodePath ()
        {
            return ServiceInstance.GetTrackingCodePath();
        }

        /// <summary>
        /// Account string from the service, passed back unchanged.
        /// </summary>
        public string GetUserAccount ()
        {
            return ServiceInstance.GetUserAccount();
        }

        /// <summary>
        /// Beacon data for a host; this method and its overload reach ServiceInstance through an
        /// explicit this, which means the same member as in the other methods.
        /// </summary>
        public List<BeaconData> GetBeaconData(string host)
        {
            return this.ServiceInstance.GetBeaconData(host);
        }

        /// <summary>
        /// Same as the host-only overload, plus a provider Type; a Type argument must be
        /// serializable by the transport in use, which this class does not check.
        /// </summary>
        public List<BeaconData> GetBeaconData ( string host, Type providerType )
        {
            return this.ServiceInstance.GetBeaconData(host, providerType);
        }

        /// <summary>
        /// Asks the service whether any provider exists; the answer is not cached, so each call is
        /// a new request.
        /// </summary>
        public bool HasProviders ()
        {
            return ServiceInstance.HasProviders();
        }

        /// <summary>
        /// Checks for a single provider by name; the name is forwarded with no trimming or case
        /// handling here.
        /// </summary>
        public bool HasProvider ( string providerName )
        {
            return ServiceInstance.HasProvider(providerName);
        }

        /// <summary>
        /// Reverse lookup of GetProviderSiteList: it maps a site URL to provider names.
        /// </summary>
        public List<string> GetSiteProviders ( string siteUrl )
        {
            return ServiceInstance.GetSiteProviders(siteUrl);
        }

        /// <summary>
        /// The viewer check is done entirely on the service side for the request it receives;
        /// nothing local is consulted.
        /// </summary>
        public bool IsAnalyticsViewer ()
        {
            return ServiceInstance.IsAnalyticsViewer();
        }

        /// <summary>
        /// Segment list for a provider, forwarded as returned.
        /// </summary>
        public List<SegmentData> GetSegments ( string provider )
        {
            return ServiceInstance.GetSegments(provider);
        }

        /// <summary>
        /// Sorting support for the named provider, as reported by the service.
        /// </summary>
        public bool AllowSorting ( string providerName )
        {
            return ServiceInstance.AllowSorting(providerName);
        }

        /// <summary>
        /// Returns the IMetrics object built by the service for the provider; no local wrapper is
        /// added.
        /// </summary>
        public IMetrics GetMetrics ( string providerName )
        {
            return ServiceInstance.GetMetrics(providerName);
        }

        /// <summary>
        /// Dimension counterpart of GetMetrics, with the same pass-through behaviour.
        /// </summary>
        public IDimensions GetDimensions ( string providerName )
        {
            return ServiceInstance.GetDimensions(providerName);
        }

        /// <summary>
        /// Returns only the name of the segment-filter cookie; this class does not read or write
        /// cookies itself.
        /// </summary>
        public string GetSegmentFilterCookieName ( string providerName )
        {
            return ServiceInstance.GetSegmentFilterCookieName(providerName);
        }

        /// <summary>
        /// Report definitions for the provider, returned as the list produced by the service.
        /// </summary>
        public List<ReportDefinition> GetReportDefinitions ( string providerName )
        {
            return ServiceInstance.GetReportDefinitions(providerName);
        }
        #endregion //Public Methods

        #region ICmsObject

        /// <summary>
        /// Explicit ICmsObject implementation. this.RequestInformation refers to the inherited
        /// member, not to this property, because an explicit implementation can be reached only
        /// through the interface type, so the getter and setter do not call themselves.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            {
                // Reads the inherited request information, so interface callers and base-class
                // code see the same value.
                return this.RequestInformation;
            }
            set
            {
                // Writes through to the inherited member, so a value set through ICmsObject is
                // also what the base class holds afterwards.
                this.RequestInformation = value;
            }
        }

        #endregion ICmsObject
    }

    #endregion
}
