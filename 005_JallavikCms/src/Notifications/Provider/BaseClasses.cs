#region Using Directives

using System;
using System.Configuration;
using System.Configuration.Provider;
using System.Web.Configuration;
using Jallavik.Cms.Common;

#endregion

namespace Jallavik.Cms.Notifications.Provider
{
    /// <summary>
    /// Collection of notification agent providers.
    /// </summary>
    public class NotificationAgentCollection : ProviderCollection
    {
        /// <summary>
        /// Overridden. Specifies that all items in the collection must be
        /// of the type <see cref="NotificationAgent" />.
        /// </summary>
        /// <param name="provider">Specifies new element to add to the collection.</param>
        public override void Add(ProviderBase provider)
        {
            if (provider == null)
            {
                throw new ArgumentNullException("provider");
            }
            if (!(provider is NotificationAgent))
            {
                throw new ArgumentException("Invalid provider type", "provider");
            }
            base.Add(provider);
        }

        /// <summary>
        /// Items in the collection are indexed by name.
        /// </summary>
        public new NotificationAgent this[string name]
        {
            // The base indexer returns null for an unknown name, so this indexer does too.
            get
            {
                return (NotificationAgent)base[name];
            }
        }
    }

    /// <summary>
    /// <para>This class implements the <see cref="ConfigurationSection" /> phrase
    /// in the web.config file for the <c>notificationAgent</c> element and corresponding
    /// subgroup of <c>providers</c>.</para>
    /// </summary>
    public class NotificationAgentConfiguration :
        ConfigurationSection
    {
        #region Attributes
        /// <summary>
        /// The settings of the configured notification agent providers.
        /// </summary>
        [ConfigurationProperty("providers")]
        public ProviderSettingsCollection Providers
        {
            get { return (ProviderSettingsCollection)this["providers"]; }
        }

        /// <summary>
        /// Additional settings of the notification agent section.
        /// </summary>
        [ConfigurationProperty("settings")]
        public NameValueConfigurationCollection Settings
        {
            get { return (NameValueConfigurationCollection)this["settings"]; }
        }
        #endregion
    }
}
