using System;
using System.Collections.Generic;
using System.ComponentModel;
using Jallavik.Cms.Common.Cache;

namespace Jallavik.Cms.Framework.Analytics.BusinessAnalytics
{
    /// <summary>
    /// Reports Analytics Event provided by Framework Layer.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public static class EventReporter
    {
        #region Properties

        /// <summary>
        /// EventReporter - IAnalyticsQueryService
        /// </summary>
        private static IAnalyticsQueryService QueryService
        {
            get
            {
                // The service is kept in the per-request cache, so each request builds its own
                // instance once and later calls in that request reuse it.
                IAnalyticsQueryService service = RequestCache<IAnalyticsQueryService>.Get(CACHE_KEY, COMPONENT_NAME);
                // A null from the cache means nothing was stored yet for this request; the factory
                // result is stored so the next call skips the factory.
                if (service == null)
                {
                    service = ObjectFactory.GetAnalyticsQueryService();
                    RequestCache<IAnalyticsQueryService>.Insert(CACHE_KEY, COMPONENT_NAME, service);
                }
                return service;
            }
            set
            {
                // The old entry is always removed first, so assigning null clears the cached
                // service and the next get builds a fresh one from the factory.
                RequestCache<IAnalyticsQueryService>.Invalidate(CACHE_KEY, COMPONENT_NAME);
                if (value != null)
                {
                    RequestCache<IAnalyticsQueryService>.Insert(CACHE_KEY, COMPONENT_NAME, value);
                }
            }
        }

        #endregion

        #region Methods
        /// <summary>
        /// Get Report Name List
        /// </summary>
        /// <returns></returns>
        public static IList<String> GetReportNameList()
        {
            // Every public method goes through the QueryService getter, so the first call in a
            // request creates and caches the service.
            return QueryService.GetReportNameList();
        }

        /// <summary>
        /// Creates the query request.
        /// </summary>
        /// <returns></returns>
        public static IAnalyticsQueryRequest CreateQueryRequest()
        {
            return QueryService.CreateQueryRequest();
        }

        /// <summary>
        /// Creates the content query request.
        /// </summary>
        /// <returns></returns>
        public static IContentQueryRequest CreateContentQueryRequest()
        {
            return QueryService.CreateContentQueryRequest();
        }

        /// <summary>
        /// Gets analytic event list.
        /// </summary>
        /// <param name="queryRequest"></param>
        /// <returns></returns>
        public static IList<IAnalyticsEventItem> GetList(IAnalyticsQueryRequest queryRequest)
        {
            return QueryService.GetList(queryRequest);
        }

        /// <summary>
        /// Gets content event list.
        /// </summary>
        /// <param name="queryRequest"></param>
        /// <returns></returns>
        public static IList<IContentEventItem> GetList(IContentQueryRequest queryRequest)
        {
            return QueryService.GetList(queryRequest);
        }

        /// <summary>
        /// Updates the data warehouse cube
        /// </summary>
        /// <param name="eventName"></param>
        /// <param name="eventDate"></param>
        public static void UpdateReportData(string eventName, DateTime eventDate)
        {
            // Runs the update on the cached query service for the given event name and date;
            // errors pass straight to the caller because nothing here catches them.
            QueryService.UpdateReportData(eventName, eventDate);
        }
        #endregion

        // Cache Constants
        private static string COMPONENT_NAME = "BusinessObjectsAnalyticsEventReporter";
        /// <summary>
        /// This key and the component name above together identify the cached entry; the getter and
        /// setter must use the same pair.
        /// </summary>
        private static string CACHE_KEY = "BusinessAnalyticsQueryService";
    }
}
