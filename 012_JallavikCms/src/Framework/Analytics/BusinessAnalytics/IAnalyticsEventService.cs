namespace Jallavik.Cms.Framework.Analytics.BusinessAnalytics
{
    using System.ComponentModel;

    using Jallavik.Cms.Common;

    /// <summary>
    /// Defines the service used to collect and store information on events which occur in response to the life cycle
    /// of visitor requests.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public interface IAnalyticsEventService
    {
        /// <summary>
        /// Factory method for instantiating a new item used to log an event.
        /// </summary>
        /// <returns>IAnalyticsEventData</returns>
        IAnalyticsEventData CreateAnalyticsEventData();

        /// <summary>
        /// Logs an event for later processing and reporting.
        /// </summary>
        /// <param name="eventObject">The event object.</param>
        void Log(IAnalyticsEventData eventObject);

        /// <summary>
        /// Add an event based on the specified event name, using default values for all other properties.
        /// </summary>
        /// <param name="eventName">The event name.</param>
        void Log(string eventName);

        /// <summary>
        /// Add an event based on the specified event name, with the specified Xml string.
        /// </summary>
        /// <param name="eventName">The event name.</param>
        /// <param name="xml">The xml.</param>
        void Log(string eventName, string xml);

        /// <summary>
        /// Add an event based on the specified event name, with the specified Xml string and count. 
        /// </summary>
        /// <param name="eventName">The event name.</param>
        /// <param name="xml">The xml.</param>
        /// <param name="count">The count.</param>
        void Log(string eventName, string xml, int count);

        /// <summary>
        /// Gets or sets the request information.
        /// </summary>
        EkRequestInformation RequestInformation { get; set; }
    }
}
