/*
 * Base data-access class for notification records that turns agent settings objects into XML and
 * back. Writing uses the settings object's runtime type. Reading asks the named agent for its
 * default settings to learn which concrete type to build, and falls back to those defaults when
 * the stored XML cannot be parsed.
 */
using System;
using System.Data.SqlClient;
using System.Xml.Serialization;

using Jallavik.Cms.DataIO;
using Jallavik.Cms.Notifications;
using Jallavik.Cms.Notifications.Provider;
using Jallavik.Cms.Notifications.Providers;
using System.IO;

namespace Jallavik.Cms.Notifications.DataIO
{
    public class NotificationDal : BaseBusinessDal
    {
        public NotificationDal(Common.EkRequestInformation requestInformation) : base (requestInformation)
        {
        }

        protected string SerializeAgentSettings(NotificationAgentSettingsData agentSettings)
        {
            // The runtime type, not the declared base type, lets subclass fields be written; a
            // null argument throws NullReferenceException here.
            XmlSerializer serializer = new XmlSerializer(agentSettings.GetType());
            string settingsXml = string.Empty;

            using (StringWriter writer = new StringWriter())
            {
                serializer.Serialize(writer, agentSettings);
                settingsXml = writer.ToString();
            }

            return settingsXml;
        }

        protected NotificationAgentSettingsData DeserializeAgentSettings(string settings, string agentName)
        {
            try
            {

                // An unknown agent name returns null rather than settings.
                NotificationAgent agent = NotificationAgentManager.Providers[agentName];
                if (agent == null) { return null; }
                NotificationAgentSettingsData defaultSettings = agent.GetAgentSettings();
                // The default instance's type tells the serializer which subclass to build from
                // the XML.
                XmlSerializer serializer = new XmlSerializer(defaultSettings.GetType());
                NotificationAgentSettingsData agentSettings = null;
                try
                {
                    using (StringReader reader = new StringReader(settings))
                    {
                        agentSettings = (NotificationAgentSettingsData)serializer.Deserialize(reader);
                    }
                }
                catch (Exception ex)
                {
                    Instrumentation.Log.WriteError(string.Format("Error deserializing Notification settings: {0} \r\n {1} ", settings, ex.ToString()));
                    // Empty or malformed XML yields the agent's fresh default settings, so callers
                    // still get a usable object.
                    agentSettings = defaultSettings;
                }
                return agentSettings;
            }
            catch (Exception ex)
            {
                Instrumentation.Log.WriteError(ex);
                // Errors outside the parse, such as a failing provider lookup, are logged and
                // rethrown.
                throw;
            }
        }
    }
}
