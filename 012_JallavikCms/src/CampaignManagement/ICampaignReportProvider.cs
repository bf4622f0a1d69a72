/*
 * Declares the same six report queries as ICampaignReport, with the same signatures, as a plain
 * interface without service attributes.
 */
namespace Jallavik.Cms.CampaignManagement
{
    using System.Collections.Generic;

    public interface ICampaignReportProvider
    {
        List<CTAReportData> GetCTAList(CTAReportCriteria criteria);

        List<PageVisitData> GetPageVisitList(PageVisitsCriteria criteria);

        List<PageVisitSourceData> GetPageVisitSourceList(PageVisitSourceCriteria criteria);

        List<ReferrerData> GetReferrerList(ReferrerCriteria criteria);

        List<TrafficSummaryData> GetTrafficSummaryList(TrafficSummaryCriteria criteria);

        CampaignReport GetCampaignReport();
    }
}
