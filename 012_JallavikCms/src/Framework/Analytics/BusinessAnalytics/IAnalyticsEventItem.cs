namespace Jallavik.Cms.Framework.Analytics.BusinessAnalytics
{
    using System.ComponentModel;

    /// <summary>
    /// Defines the properties available on an item returned in response to a query for event logs.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public interface IAnalyticsEventItem
    {
        /// <summary>
        /// Gets or sets the identifier.
        /// </summary>
        long Id { get; set; }

        /// <summary>
        /// Gets or sets the Xml.
        /// </summary>
        string Xml { get; set; }
    }
}
