/*
 * Configuration section listing the subscription type provider settings and naming the default
 * provider.
 */
using System.Configuration;

namespace Jallavik.Cms.Commerce.Subscriptions {
    public class SubscriptionTypeProviderSection : ConfigurationSection {
        [ConfigurationProperty("providers")]
        public ProviderSettingsCollection Providers {
            get {
                return (ProviderSettingsCollection) base["providers"];
            }
        }

        /// <summary>
        /// Has no default value, so configuration must name a provider that the manager can find.
        /// </summary>
        [ConfigurationProperty("defaultProvider")]
        public string DefaultProvider {
            get {
                return (string) base["defaultProvider"];
            }
            set {
                base["defaultProvider"] = value;
            }
        }
    }
}
