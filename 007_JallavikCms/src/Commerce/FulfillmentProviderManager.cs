/*
 * Loads fulfillment providers from the "Fulfillment" configuration section and hands out the
 * default one. The default name is read from the section when the type loads and may be changed
 * through DefaultProviderName. Any access that finds the cached provider missing or named
 * differently rebuilds the whole collection under a lock. Provider and GetProvider return a
 * freshly instantiated copy each time, not the cached object.
 */
namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Configuration.Provider;
    using System.Web.Configuration;

    public class FulfillmentProviderManager
    {
        private static FulfillmentProvider _provider;
        private static FulfillmentProviderCollection _providers;
        private static object _lock = new object();
        private static string _defaultprovider = string.Empty;
        private static FulfillmentServiceSection _section;

        static FulfillmentProviderManager()
        {
            _defaultprovider = GatewaySection.DefaultProvider;
        }

        /// <summary>
        /// Changing this value makes the next Provider, Providers or GetProvider access reload the
        /// collection and select the provider with the new name.
        /// </summary>
        public static string DefaultProviderName
        {
            get
            {
                return _defaultprovider;
            }
            set
            {
                _defaultprovider = value;
            }
        }
        private static FulfillmentServiceSection GatewaySection
        {
            get
            {
                if (_section == null)
                {
                    // Read from the web configuration once and then cached for the process.
                    _section = (FulfillmentServiceSection)WebConfigurationManager.GetSection("Fulfillment");
                }
                return _section;
            }
        }

        private static void Initialize()
        {
            // Checked once outside the lock so the common path skips locking, and again inside it
            // so threads queued behind the first do not rebuild the collection a second time.
            if (_provider == null || _provider.Name != _defaultprovider)
            {
                lock (_lock)
                {
                    if (_provider == null || _provider.Name != _defaultprovider)
                    {
                        _providers = new FulfillmentProviderCollection();
                        ProvidersHelper.InstantiateProviders(GatewaySection.Providers, _providers, typeof(FulfillmentProvider));
                        // Example: defaultProvider "Workflow" with no providers entry of that name
                        // gives null here, which leads to the ProviderException below.
                        _provider = _providers[FulfillmentProviderManager.DefaultProviderName];
                        if (_provider == null)
                        {
                            throw new ProviderException("Unable to load FulfillmentProvider");
                        }
                        _provider.ProviderName = FulfillmentProviderManager.DefaultProviderName;
                    }
                }
            }
        }

        public static FulfillmentProvider Provider
        {
            get
            {
                if (_provider == null || _provider.Name != DefaultProviderName)
                {
                    Initialize();
                }
                // Returns a new instance built from the chosen provider's config entry, so state
                // set on one returned provider is not seen by the next caller.
                return GetProviderInstance(_provider);
            }
        }

        public static FulfillmentProviderCollection Providers
        {
            get
            {
                if (_providers == null || _provider.Name != DefaultProviderName)
                {
                    Initialize();
                }
                return _providers;
            }
        }

        public static FulfillmentProvider GetProvider(string name)
        {
            if (_provider == null || _provider.Name != DefaultProviderName)
            {
                Initialize();
            }
            return GetProviderInstance(_providers[name]);
        }
        private static FulfillmentProvider GetProviderInstance(FulfillmentProvider provider)
        {
            // Needs a public parameterless constructor. The copy is built and initialized from the
            // provider's config entry, so it keeps its name and config attributes.
            FulfillmentProvider _newinstance = (FulfillmentProvider)ProvidersHelper.InstantiateProvider(GatewaySection.Providers[provider.Name], typeof(FulfillmentProvider));
            _newinstance.ProviderName = FulfillmentProviderManager.DefaultProviderName;
            return _newinstance;
        }

    }
}
