using System;


namespace Jallavik.Cms.Notifications
{
    /// <summary>
    /// Provides the data needed for a notification to be sent.
    /// </summary>
    [Serializable]
    public class UserNotificationData
    {
        /// <summary>
        /// Fields stay null until they are set. The default constructor fills nothing.
        /// </summary>
        private NotificationAgentSettingsData _agentSettings;
        private string _agentName;
        private UserData _user;

        public UserNotificationData() { }

        #region Properties

        public UserData User
        {
            get { return _user; }
            set { _user = value; }
        }

        /// <summary>
        /// Identifies the agent that should deliver the message, alongside the settings in
        /// AgentSettings.
        /// </summary>
        public string AgentName
        {
            get { return _agentName; }
            set { _agentName = value; }
        }

        /// <summary>
        /// Agent Settings related to the provider that will get this message.
        /// </summary>
        public NotificationAgentSettingsData AgentSettings
        {
            get { return _agentSettings; }
            set { _agentSettings = value; }
        }
        #endregion
    }
}
