/*
 * Base for notification senders loaded through the provider model. A subclass supplies its
 * settings object and delivers a NotificationMessageData. Initialize reads one optional flag from
 * the provider configuration before passing the collection on to ProviderBase.
 */
using System;
using System.Diagnostics.CodeAnalysis;

namespace Jallavik.Cms.Notifications
{
    using System.Configuration.Provider;

    [Serializable]
    public abstract class NotificationAgent : ProviderBase
    {
        public abstract NotificationAgentSettingsData GetAgentSettings();
        public abstract void Send(NotificationMessageData message);

        private bool _validationRequired;

        public bool IsValidationRequired
        {
            get
            {
                return this._validationRequired;
            }
        }

        [SuppressMessage("Microsoft.Security.Xml", "CA3053:UseXmlSecureResolver", Justification = "This code is not used in ASP.NET. It is a component of ASP.NET, but just a part of a larger library that should not be trusted.")]
        public override void Initialize(string name, System.Collections.Specialized.NameValueCollection config)
        {
            if (config == null) throw (new ArgumentNullException("config"));
            if ((config.Count > 0))
            {
                if ((string.IsNullOrEmpty(config["validationRequired"]) == false))
                {
                    // A value that bool.TryParse rejects, such as "yes" or "1", leaves the flag
                    // false instead of throwing. "True" or "false" is accepted in any letter case.
                    bool.TryParse(config["validationRequired"], out this._validationRequired);
                }
            }
            base.Initialize(name, config);

        }
    }

}
