using Jallavik.Cms.Framework.Analytics.BusinessAnalytics;

namespace Jallavik.Cms.Analytics.InternalSupport.DTO
{
	/// <summary>
	/// Internal data object that conforms to the Analytics content query request contract.
	/// </summary>
	/// <seealso cref="Jallavik.Cms.Analytics.InternalSupport.DTO.AnalyticsQueryRequest" />
	/// <seealso cref="Jallavik.Cms.Framework.Analytics.BusinessAnalytics.IContentQueryRequest" />
	public class ContentQueryRequest : AnalyticsQueryRequest, IContentQueryRequest
    {
        /// <summary>
        /// The language ID.
        /// </summary>
        public int LanguageId { get; set; }
        
        /// <summary>
        /// The folder ID of the requested events.
        /// </summary>
        public long FolderId { get; set; }

        /// <summary>
        /// Enabled if the report should return events from child folders.
        /// </summary>
        public bool IncludeChildFolders { get; set; }

        /// <summary>
        /// The taxonomy ID to limit the report results by.
        /// </summary>
        public long TaxonomyId { get; set; }

        /// <summary>
        /// Enabled if the report should return events associated with child taxonomy.
        /// </summary>
        public bool IncludeChildTaxonomy { get; set; }
    }
}
