using Jallavik.Cms.Framework.Analytics.BusinessAnalytics;

namespace Jallavik.Cms.Analytics.InternalSupport.DTO
{
	/// <summary>
	/// Internal data object that conforms to the Analytics event report item contract.
	/// </summary>
	/// <seealso cref="Jallavik.Cms.Framework.Analytics.BusinessAnalytics.IAnalyticsEventItem" />
    public class AnalyticsEventItem : IAnalyticsEventItem
    {
        /// <summary>
        /// The event ID.
        /// </summary>
        public long Id { get; set; }

        /// <summary>
        /// The report XML string.
        /// </summary>
        public string Xml { get; set; }
    }
}
