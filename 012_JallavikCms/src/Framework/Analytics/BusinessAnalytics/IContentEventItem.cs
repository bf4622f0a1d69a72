namespace Jallavik.Cms.Framework.Analytics.BusinessAnalytics
{
    using System.ComponentModel;

    /// <summary>
    /// Defines the properties available on an item returned in response to a query for event logs.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public interface IContentEventItem : IAnalyticsEventItem
    {
        /// <summary>
        /// Gets or sets the ContentLanguageId property.
        /// </summary>
        /// <value>The language id.</value>
        int LanguageId { get; set; }

        /// <summary>
        /// Gets or sets the quicklink.
        /// </summary>
        /// <remarks>This can be overridden to take into account the different rules 
        /// for quicklink construction for file, image, and content types.</remarks>
        /// <value>The quicklink.</value>
        string Quicklink { get; set; }

        /// <summary>
        /// Gets the title of the content item, less any HTML markup.
        /// </summary>
        /// <value>The title.</value>
        string Title { get; set; }

        /// <summary>
        /// Gets the teaser of the content item, where the teaser is wither the content summary
        /// or part of the content's body, less any HTML markup.
        /// </summary>
        /// <value>The teaser.</value>
        string Teaser { get; set; }

        /// <summary>
        /// Gets the status.
        /// </summary>
        /// <value>The status.</value>
        char Status { get; set; }

        /// <summary>
        /// Gets the folder id.
        /// </summary>
        /// <value>The folder id.</value>
        long FolderId { get; set; }

        /// <summary>
        /// Gets the event count.
        /// </summary>
        int Count { get; set; }

        /// <summary>
        /// Gets the number per visitor average of events.
        /// </summary>
        decimal Average { get; set; }
    }
}
