/*
 * Loads the subscription type providers from the "subscriptionTypeProvider" section once, in the
 * static constructor, and exposes the default and the full collection through static properties.
 * Unlike the shipment manager, it never reloads. Any exception from Initialize makes the type
 * unusable, and each later access throws TypeInitializationException.
 */
using System.Configuration;
using System.Configuration.Provider;
using System.Web.Configuration;

namespace Jallavik.Cms.Commerce.Subscriptions {
    public class SubscriptionTypeProviderManager {
        private static SubscriptionTypeProvider _defaultProvider;
        private static SubscriptionTypeProviderCollection _providers;

        static SubscriptionTypeProviderManager() {
            Initialize();
        }

        private static void Initialize() {
            SubscriptionTypeProviderSection section = (SubscriptionTypeProviderSection) ConfigurationManager.GetSection("subscriptionTypeProvider");
            if (section == null) {
                throw new ConfigurationErrorsException("SubscriptionTypeProvider configuration section is not set correctly.");
            }
            _providers = new SubscriptionTypeProviderCollection();

            ProvidersHelper.InstantiateProviders(section.Providers, _providers, typeof(SubscriptionTypeProvider));
            // Locks the collection so no provider can be added later.
            _providers.SetReadOnly();

            _defaultProvider = _providers[section.DefaultProvider];
            // The name was not found among the configured providers. The error carries the source
            // file and line of the defaultProvider attribute.
            if (_defaultProvider == null) {
                throw new ConfigurationErrorsException("default provider is not specified.", section.ElementInformation.Properties["defaultProvider"].Source, section.ElementInformation.Properties["defaultProvider"].LineNumber);
            }
        }
        public static SubscriptionTypeProvider Provider {
            get {
                return _defaultProvider;
            }
        }
        public static SubscriptionTypeProviderCollection Providers {
            get {
                return _providers;
            }
        }
    }
}
