/*
 * Static entry point that creates and logs analytics events by forwarding every call to one
 * IAnalyticsEventService instance. The EventService property looks the service up in RequestCache
 * under a fixed key and component name. On a miss, it builds a service with ObjectFactory and
 * stores it there, so later calls that reach the same cache entry reuse that instance. The setter
 * lets callers replace the cached service or clear it.
 */
namespace Jallavik.Cms.Framework.Analytics.BusinessAnalytics
{
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public static class EventLogger
    {
        private static string COMPONENT_NAME = "BusinessObjectsAnalyticsEventLogger";
        private static string CACHE_KEY = "BusinessAnalyticsEventService";

        private static IAnalyticsEventService EventService
        {
            get
            {
                IAnalyticsEventService eventService = Jallavik.Cms.Common.Cache.RequestCache<IAnalyticsEventService>.Get(CACHE_KEY, COMPONENT_NAME);

                // A miss means nothing is stored under this key and component name, so a fresh
                // service is created and cached before it is returned.
                if (eventService == null)
                {
                    eventService = Jallavik.Cms.ObjectFactory.GetAnalyticsEventService();
                    Jallavik.Cms.Common.Cache.RequestCache<IAnalyticsEventService>.Insert(CACHE_KEY, COMPONENT_NAME, eventService);
                }
                return eventService;
            }
            set
            {
                // invalidate the current cache and set new data into the cache if available.
                Jallavik.Cms.Common.Cache.RequestCache<IAnalyticsEventService>.Invalidate(CACHE_KEY, COMPONENT_NAME);
                // Passing null leaves the entry invalidated, so the next get creates a new service
                // through ObjectFactory.
                if (value != null)
                {
                    Jallavik.Cms.Common.Cache.RequestCache<IAnalyticsEventService>.Insert(CACHE_KEY, COMPONENT_NAME, value);
                }
            }
        }

        public static IAnalyticsEventData CreateAnalyticsEventData()
        {
            return EventService.CreateAnalyticsEventData();
        }

        public static void Log(IAnalyticsEventData eventObject)
        {
            EventService.Log(eventObject);
        }

        public static void Log(string eventName)
        {
            EventService.Log(eventName);
        }

        public static void Log(string eventName, string xml)
        {
            EventService.Log(eventName, xml);
        }

        public static void Log(string eventName, string xml, int count)
        {
            EventService.Log(eventName, xml, count);
        }
    }
}
