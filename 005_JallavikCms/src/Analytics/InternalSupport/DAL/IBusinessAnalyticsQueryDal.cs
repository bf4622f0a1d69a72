/*
 * Declares the analytics read and update contract: report names, event or content query results
 * (overload chosen by request type), and refreshing report data for one event and date.
 */
namespace Jallavik.Cms.Analytics.InternalSupport.DAL
{
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework.Analytics.BusinessAnalytics;

    using System.Collections.Generic;

    public interface IBusinessAnalyticsQueryDal
    {
        IList<string> GetReportNameList();
        IList<IAnalyticsEventItem> GetList(IAnalyticsQueryRequest queryRequest);
        IList<IContentEventItem> GetList(IContentQueryRequest queryRequest);
        void UpdateReportData(string eventName, System.DateTime eventDate);
    }
}
