using System;

namespace Jallavik.Cms.Notifications
{
    /// <summary>
    /// Contains Agent specific settings data.  This class should be inherited to
    /// contain settings on specific data
    /// </summary>    
    [Serializable]
    public abstract class NotificationAgentSettingsData
    {
        /// <summary>
        /// Subclasses add the settings fields for their own agent.
        /// </summary>
        public NotificationAgentSettingsData() { }

        /// <summary>
        /// Compares the current NotificationAgentSettingsData with the original agent settings used to create it.
        /// </summary>
        /// <param name="originalSettings"></param>
        /// <returns></returns>
        public virtual bool ReValidationRequired(NotificationAgentSettingsData originalSettings)
        {
            return false;
        }
    }
}
