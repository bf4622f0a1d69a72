/*
 * Notification agent that delivers a message by adding its activity to the recipient's activity
 * stream. It reports ActivityStreamAgentSettingsData as its settings type, which the notification
 * data layer uses to deserialize stored settings for this agent. Sending is best effort: a message
 * without an activity is logged and skipped, and delivery errors are logged instead of thrown.
 */
using System;
using System.Collections.Specialized;
using System.Xml.Serialization;

using Jallavik.Cms.Notifications.Provider;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Notifications.Providers
{
	public class ActivityStreamAgent : NotificationAgent
	{
        private Common.EkRequestInformation _requestInformation;

        public ActivityStreamAgent() { }

        /// <summary>
        /// Fetched on first use and then cached for the life of the agent instance.
        /// </summary>
        protected Common.EkRequestInformation RequestInformation 
        {
            get
            {
                if (this._requestInformation == null) 
                {
                    this._requestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                }

                return this._requestInformation;
            }
        }

        public override void Initialize(string name, NameValueCollection config)
        {
            if (config == null)
            {
                throw new ArgumentNullException("config");
            }

            // An empty name falls back to "ActivityStreamAgent" before base initialization.
            if (string.IsNullOrEmpty(name))
            {
                name = "ActivityStreamAgent";
            }

            base.Initialize(name, config);
        }

        public override NotificationAgentSettingsData GetAgentSettings()
        {
            return new ActivityStreamAgentSettingsData();
        }

        public override void Send(NotificationMessageData message)
        {
            if (message.Activity == null)
            {
                Instrumentation.Log.WriteInfo("ActivityStreamAgent: NotificationMessageData does not contain an activity so it cannot be sent to users activity feed.");
                return;
            }

            try
            {
                // The recipient id comes from message.UserNotification.User, so that chain must be
                // set.
                ObjectFactory.GetActivityStream().SendActivityToUsersStream(message.Activity.Id, message.UserNotification.User.Id);
            }
            catch (Exception ex) 
            {
                Instrumentation.Log.WriteError("Error sending notification to users ActivityStream:\r\n" + ex.ToString());
            }
        }
    }
}
