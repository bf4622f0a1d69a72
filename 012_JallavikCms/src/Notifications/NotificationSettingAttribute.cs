using System;

namespace Jallavik.Cms.Notifications
{
    /// <summary>
    /// Use this attribute on any NotificationAgentSetting properties to designate whether or not 
    /// they are required to send notifications.
    /// </summary>
    public class NotificationSettingAttribute : Attribute
    {
        private bool _required;

        /// <summary>
        /// With the parameterless form, IsRequired stays false until the named property is set.
        /// </summary>
        public NotificationSettingAttribute() { }

        /// <summary>
        /// Marks a settings property as required (true) or optional (false) for sending.
        /// </summary>
        public NotificationSettingAttribute(bool isRequired)
        {
            _required = isRequired;
        }

        public bool IsRequired
        {
            get { return _required; }
            set { _required = value; }
        }
    }
}
