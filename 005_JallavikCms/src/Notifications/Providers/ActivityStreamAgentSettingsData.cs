/*
 * Settings type for the activity stream agent, which never asks for settings to be validated again
 * after a change.
 */
using System.Xml.Serialization;

using Jallavik.Cms.Notifications.Provider;

namespace Jallavik.Cms.Notifications.Providers
{
	public class ActivityStreamAgentSettingsData : NotificationAgentSettingsData
	{
		public ActivityStreamAgentSettingsData() { }

        public override bool ReValidationRequired(NotificationAgentSettingsData originalSettings)
        {
            return false;
        }
    }
}
