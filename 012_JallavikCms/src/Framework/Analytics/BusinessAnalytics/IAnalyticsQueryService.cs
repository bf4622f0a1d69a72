namespace Jallavik.Cms.Framework.Analytics.BusinessAnalytics
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;

    using Jallavik.Cms.Common;

    /// <summary>
    /// Defines the analytics query service
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public interface IAnalyticsQueryService
    {
        /// <summary>
        /// Gets the a list of report names.
        /// </summary>
        /// <returns>A list of report names.</returns>
        IList<string> GetReportNameList();

        /// <summary>
        /// Factory method for instantiating a new item to encapsulate the constructed query of a list of event logs.
        /// </summary>
        /// <returns>IAnalyticsQueryRequest</returns>
        IAnalyticsQueryRequest CreateQueryRequest();

        /// <summary>
        /// Factory method for instantiating a new item to encapsulate the constructed query of a list of content event logs.
        /// </summary>
        /// <returns>IContentQueryRequest</returns>
        IContentQueryRequest CreateContentQueryRequest();

        /// <summary>
        /// Retrieve an enumerable collection of items representing the results of the query.
        /// </summary>
        /// <param name="queryRequest">The query request information.</param>
        /// <returns>IList&lt;IAnalyticsEventItem&gt;.</returns>
        IList<IAnalyticsEventItem> GetList(IAnalyticsQueryRequest queryRequest);

        ///<summary>
        /// Return a content item and a quicklink to a content item.
        ///</summary>
        ///<param name="queryRequest">Query parameters that uniquely identify the content item and its quicklink.</param>
        ///<returns>List of IContentEventItem</returns>
        IList<IContentEventItem> GetList(IContentQueryRequest queryRequest);

        /// <summary>
        /// Completes and updates the report and event data without waiting for the 
        /// scheduled aggregation job
        /// </summary>
        /// <param name="eventName">Event name</param>
        /// <param name="eventDate">Event date</param>
        void UpdateReportData(string eventName, DateTime eventDate);

        /// <summary>
        /// Gets or sets the request information.
        /// </summary>
        EkRequestInformation RequestInformation { get; set; }
    }
}
