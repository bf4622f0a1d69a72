namespace Jallavik.Cms.Framework.Analytics.BusinessAnalytics
{
    using System;
    using System.ComponentModel;

    using Jallavik.Cms.Common;

    /// <summary>
    /// Defines the properties available for constructing a query for items representing events that have occurred.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public interface IAnalyticsQueryRequest
    {
        /// <summary>
        /// Gets or sets the name of the report.
        /// </summary>
        string ReportName { get; set; }

        /// <summary>
        /// Gets or sets the site identifier.
        /// </summary>
        long SiteId { get; set; }

        /// <summary>
        /// Gets or sets the user identifier.
        /// </summary>
        long UserId { get; set; }

        /// <summary>
        /// Gets or sets the event start date.
        /// </summary>
        /// <value>
        /// The event start date.
        /// </value>
        DateTime EventStartDate { get; set; }

        /// <summary>
        /// Gets or sets the event end date.
        /// </summary>
        DateTime EventEndDate { get; set; }

        /// <summary>
        /// Gets or sets the paging information.
        /// </summary>
        PagingInfo PagingInfo { get; set; }

        /// <summary>
        /// Gets or sets the order by direction.
        /// </summary>
        EkEnumeration.OrderByDirection OrderByDirection { get; set; }
        
        /// <summary>
        /// Gets or sets the xml.
        /// </summary>
        string Xml { get; set; }
    }
}
