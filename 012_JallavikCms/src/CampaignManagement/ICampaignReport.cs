/*
 * A WCF service contract for campaign reports. It has five queries that each take their own
 * criteria type and return a list, plus GetCampaignReport, which takes no arguments. Every
 * operation's Action and Name equal its method name, and ICampaignReportProvider declares the same
 * six methods without the service attributes.
 */
namespace Jallavik.Cms.CampaignManagement
{
    using System.Collections.Generic;
    using System.ServiceModel;

    using Jallavik.Cms.Common;

    /// <summary>
    /// Defines methods that provide access to the Jallavik.Cms core fuctionality.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    public partial interface ICampaignReport
    {
        [OperationContract(Action = "GetCTAList", Name = "GetCTAList")]
        List<CTAReportData> GetCTAList(CTAReportCriteria criteria);

        [OperationContract(Action = "GetPageVisitList", Name = "GetPageVisitList")]
        List<PageVisitData> GetPageVisitList(PageVisitsCriteria criteria);

        [OperationContract(Action = "GetPageVisitSourceList", Name = "GetPageVisitSourceList")]
        List<PageVisitSourceData> GetPageVisitSourceList(PageVisitSourceCriteria criteria);

        [OperationContract(Action = "GetReferrerList", Name = "GetReferrerList")]
        List<ReferrerData> GetReferrerList(ReferrerCriteria criteria);

        [OperationContract(Action = "GetTrafficSummaryList", Name = "GetTrafficSummaryList")]
        List<TrafficSummaryData> GetTrafficSummaryList(TrafficSummaryCriteria criteria);
        
        /// <summary>
        /// The only operation without criteria; it returns a single CampaignReport rather than a
        /// list.
        /// </summary>
        [OperationContract(Action = "GetCampaignReport", Name = "GetCampaignReport")]
        CampaignReport GetCampaignReport();
    }
}
