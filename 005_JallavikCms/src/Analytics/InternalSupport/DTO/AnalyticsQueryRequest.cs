using System;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.Analytics.BusinessAnalytics;

namespace Jallavik.Cms.Analytics.InternalSupport.DTO
{
	/// <summary>
	/// Internal data object that conforms to the Analytics query request contract.
	/// </summary>
	/// <seealso cref="Jallavik.Cms.Framework.Analytics.BusinessAnalytics.IAnalyticsQueryRequest" />
    public class AnalyticsQueryRequest : IAnalyticsQueryRequest
    {
        /// <summary>
        /// The name of the report being requested.
        /// </summary>
        public string ReportName { get; set; }
        
        /// <summary>
        /// The site ID.
        /// </summary>
        public long SiteId { get; set; }

        /// <summary>
        /// The user ID.
        /// </summary>
        public long UserId { get; set; }
        
        /// <summary>
        /// The starting date of the requested events.
        /// </summary>
        public DateTime EventStartDate { get; set; }
        
        /// <summary>
        /// The ending date of the requested events.
        /// </summary>
        public DateTime EventEndDate { get; set; }
        
        /// <summary>
        /// The details of the report paging.
        /// </summary>
        public PagingInfo PagingInfo { get; set; }

        /// <summary>
        /// The sort direction of the results.
        /// </summary>
        public EkEnumeration.OrderByDirection OrderByDirection { get; set; }

        /// <summary>
        /// The series of filter XML commands.
        /// </summary>
        public string Xml { get; set; }
    }
}
