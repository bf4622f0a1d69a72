/*
 * A static wrapper with a private constructor; both methods pass the WebEventData straight to the
 * matching static methods on root.
 */
namespace Jallavik.Cms.Content.Calendar.EventPersistence
{
    internal class EventPersistenceManager
    {
        private EventPersistenceManager()
        {

        }

        public static void LoadEventData(Jallavik.Cms.Common.Calendar.WebEventData eventData)
        {
            root.LoadEventDataFromXml(eventData);
        }

        public static string GetEventDataXml(Jallavik.Cms.Common.Calendar.WebEventData eventData)
        {
            return root.GetEventDataXml(eventData);
        }
    }
}
