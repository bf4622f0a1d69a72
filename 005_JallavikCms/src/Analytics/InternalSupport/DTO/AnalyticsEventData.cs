using Jallavik.Cms.Framework.Analytics.BusinessAnalytics;
using System;

namespace Jallavik.Cms.Analytics.InternalSupport.DTO
{
	/// <summary>
	/// Internal data object that conforms to the Analytics event data contract.
	/// </summary>
	/// <seealso cref="Jallavik.Cms.Framework.Analytics.BusinessAnalytics.IAnalyticsEventData" />
    public class AnalyticsEventData : IAnalyticsEventData
    {
        /// <summary>
        /// The name of the event.
        /// </summary>
        public string EventName { get; set; }

        /// <summary>
        /// The custom ID value.
        /// </summary>
        public long ObjectId { get; set; }

        /// <summary>
        /// The language ID.
        /// </summary>
        public int LanguageId { get; set; }

        /// <summary>
        /// The Campaign ID.
        /// </summary>
        public long CampaignId { get; set; }

        /// <summary>
        /// The Split ID.
        /// </summary>
        public int SplitId { get; set; }

        /// <summary>
        /// The site ID.
        /// </summary>
        public long SiteId { get; set; }

        /// <summary>
        /// The user ID.
        /// </summary>
        public long UserId { get; set; }

        /// <summary>
        /// The string value stored in the visitor cookie.
        /// </summary>
        public string VisitorId { get; set; }

        /// <summary>
        /// The event count.
        /// </summary>
        public int EventCount { get; set; }

        /// <summary>
        /// The date when the event occurred.
        /// </summary>
        public DateTime EventDate { get; set; }

        /// <summary>
        /// A report XML string.
        /// </summary>
        public string Xml { get; set; }
    }
}
