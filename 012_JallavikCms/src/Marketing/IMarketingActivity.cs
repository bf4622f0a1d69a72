using System;
using System.Collections.Generic;
using Jallavik.Cms;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Marketing
{
    /// <summary>
    /// Marketing activity log plus email tracking and bounce handling. The tracking methods return
    /// a bool that callers can test to see whether the event was recorded.
    /// </summary>
    public interface IMarketingActivity : ICmsObject
    {

        /// <summary>
        /// Add Marketing Activity. 
        /// </summary>
        /// <param name="MarketingActivity">Marketing Activity Data</param>
        /// <remarks>Type</remarks>
        void Add(MarketingActivityData MarketingActivity);

        /// <summary>
        /// Update Marketing Activity. 
        /// </summary>
        /// <param name="MarketingActivity">Marketing Activity Data</param>
        /// <remarks>Type</remarks>
        void Update(MarketingActivityData MarketingActivity);

        /// <summary>
        /// Delete Marketing Activity.
        /// </summary>
        /// <param name="id">Marketing Activity Id</param>
        /// <remarks>Type</remarks>
        void Delete(long id);

        /// <summary>
        /// Get Marketing Activity Data.
        /// </summary>
        /// <param name="id">Marketing Activity Id</param>
        /// <returns>Marketing Activity Data</returns>
        MarketingActivityData GetItem(long id);

        /// <summary>
        /// Get list of Marketing Activity Data.
        /// </summary>
        /// <param name="criteira">Criteria</param>
        /// <returns>List of Marketing Activity Data</returns>
        List<MarketingActivityData> GetList(Criteria<MarketingActivityProperty> criteira);
        /// <summary>
        /// Get list of Marketing Activity Data of a user.
        /// </summary>
        /// <param name="userId">userId</param>
        /// <param name="pagingInfo">paging info</param>
        /// <returns>List of Marketing Activity Data</returns>
        List<MarketingActivityData> GetListForUser(long userId, PagingInfo pagingInfo);

        /// <summary>
        /// Detects bounce type from the message body
        /// </summary>
        /// <param name="message">message body as text</param>
        BounceTypes GetBounceType(string message);

        /// <summary>
        /// Notify analytics when subscribers click on a email link
        /// </summary>
        bool ClickLink(long emailId, long subscriberId, string link);
        
        /// <summary>
        /// Notify analytics when subscriber opens the email
        /// </summary>
        bool OpenEmail(long emailId, long subscriberId);
        /// <summary>
        ///  Notifies analytics when subscriber forwards an email
        /// </summary>
        bool ForwardEmail(long emailId, long subscriberId);
        /// <summary>
        /// Marks an email hard bounced 
        /// </summary>
        void HardBounce(string email);
        /// <summary>
        /// Marks an email soft bounced 
        /// </summary>
        void SoftBounce(string email);
        /// <summary>
        /// Get hard bounce email id
        /// </summary>
        string GetHardBounceMailId(string message);
        /// <summary>
        ///  Gets soft bounce email
        /// </summary>
        string GetSoftBounceMailId(string message);

        /// <summary>
        /// Updates Bounces
        /// </summary>
        long UpdateEmailBounces(string subscriberEmail, int softBounceCount, int hardBounceCount);
        
        /// <summary>
        /// Gets report for an email
        /// </summary>
        /// <param name="campaignId">campaign id</param>
        SummaryReportData GetReport(long campaignId);

        /// <summary>
        /// Gets report related to split tests an email
        /// </summary>
        /// <param name="campaignId">campaign id</param>
        /// <param name="splitIds">list of split ids</param>
        SummaryReportData GetReport(long campaignId, List<int> splitIds);

        /// <summary>
        /// Get Time report
        /// </summary>
        TimeReportData GetTimeReport(long campaignId, List<long> eventIds);

        /// <summary>
        /// Get Link Report
        /// </summary>
        /// <param name="campaignId">campaign id</param>
        LinkReportData GetLinkReport(long campaignId);
        /// <summary>
        /// Gets Link report for an email with split ids
        /// </summary>
        /// <param name="campaignId">campaign Id</param>
        /// <param name="splitIds">List of Split ids</param>
        LinkReportData GetLinkReport(long campaignId, List<int> splitIds);
    }
}
