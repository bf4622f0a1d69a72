namespace Jallavik.Cms.Framework.Analytics.BusinessAnalytics
{
    using System.ComponentModel;
    using System.Linq;

    /// <summary>
    /// Defines the properties available on an item used to request aggregated reports of page views, 
    /// media plays and content item downloads.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public interface IContentQueryRequest : IAnalyticsQueryRequest
    {
        /// <summary>
        /// Gets or sets the content language id.
        /// </summary>
        /// <value>The language id.</value>
        int LanguageId { get; set; }

        /// <summary>
        /// Gets or sets the folder.
        /// </summary>
        /// <value>The folder.</value>
        long FolderId { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether or not to include content from child folders in the counts.
        /// </summary>
        /// <value><c>true</c> if include child folders; otherwise, <c>false</c>.</value>
        bool IncludeChildFolders { get; set; }

        /// <summary>
        /// Gets or sets the taxonomy id.
        /// </summary>
        /// <value>The taxonomy id.</value>
        long TaxonomyId { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [include child taxonomy].
        /// </summary>
        /// <value><c>true</c> if [include child taxonomy]; otherwise, <c>false</c>.</value>
        bool IncludeChildTaxonomy { get; set; }
    }
}
