namespace Jallavik.Cms.Framework.Analytics.BusinessAnalytics
{
    using System;
    using System.ComponentModel;

    /// <summary>
    /// Defines the properties available on an item used to record the occurrence of an analytics event
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public interface IAnalyticsEventData
    {
        /// <summary>
        /// Gets or sets the event name.
        /// </summary>
        string EventName { get; set; }

        /// <summary>
        /// Gets or sets the object identifier.
        /// </summary>
        long ObjectId { get; set; }

        /// <summary>
        /// Gets or sets the content language identifier.
        /// </summary>
        int LanguageId { get; set; }

        /// <summary>
        /// Gets or sets the campaign identifier.
        /// </summary>
        long CampaignId { get; set; }

        /// <summary>
        /// Gets or sets the content split test identifier.
        /// </summary>
        int SplitId { get; set; }

        /// <summary>
        /// Gets or sets the site identifier.
        /// </summary>
        long SiteId { get; set; }

        /// <summary>
        /// Gets or sets the user identifier.
        /// </summary>
        long UserId { get; set; }

        /// <summary>
        /// Gets or sets the browser identifier.
        /// </summary>
        string VisitorId { get; set; }

        /// <summary>
        /// Gets or sets the event count.
        /// </summary>
        int EventCount { get; set; }

        /// <summary>
        /// Gets or sets the event date.
        /// </summary>
        DateTime EventDate { get; set; }

        /// <summary>
        /// Gets or sets the xml.
        /// </summary>
        string Xml { get; set; }
    }
}
