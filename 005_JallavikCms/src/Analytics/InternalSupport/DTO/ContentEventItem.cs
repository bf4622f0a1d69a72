using Jallavik.Cms.Framework.Analytics.BusinessAnalytics;

namespace Jallavik.Cms.Analytics.InternalSupport.DTO
{
	/// <summary>
	/// Internal data object that conforms to the Analytics content event report item contract.
	/// </summary>
	/// <seealso cref="Jallavik.Cms.Analytics.InternalSupport.DTO.AnalyticsEventItem" />
	/// <seealso cref="Jallavik.Cms.Framework.Analytics.BusinessAnalytics.IContentEventItem" />
	public class ContentEventItem : AnalyticsEventItem, IContentEventItem
    {
        /// <summary>
        /// The language ID.
        /// </summary>
        public int LanguageId { get; set; }

        /// <summary>
        /// The quicklink URL.
        /// </summary>
        public string Quicklink { get; set; }

        /// <summary>
        /// The folder ID.
        /// </summary>
        public long FolderId { get; set; }

        /// <summary>
        /// The title of the content.
        /// </summary>
        public string Title { get; set; }

        /// <summary>
        /// The teaser of the content.
        /// </summary>
        public string Teaser { get; set; }

        /// <summary>
        /// The status code of the content.
        /// </summary>
        public char Status { get; set; }

        /// <summary>
        /// The count of values being reported.
        /// </summary>
        public int Count { get; set; }

        /// <summary>
        /// The average of values being reported.
        /// </summary>
        public decimal Average { get; set; }
    }
}
