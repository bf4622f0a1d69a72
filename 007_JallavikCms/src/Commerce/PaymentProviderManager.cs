namespace Jallavik.Cms.Commerce
{
    #region Using

    using System;
    using System.Configuration.Provider;
    using System.Web.Configuration;

    #endregion Using

    /// <summary>
    /// Manager class to return a PaymnetProvider to the CatalogManager.
    /// </summary>
    public class PaymentProviderManager
    {
        #region Members

        /// <summary>
        /// Provider to be used for all gateway operations.
        /// </summary>
        private static PaymentGatewayProvider _provider = null;

        /// <summary>
        /// Provider collection to be used for all gateway operations.
        /// </summary>
        private static PaymentGatewayProviderCollection _providers = null;

        /// <summary>
        /// Object lock used for threading in this Manager class.
        /// </summary>
        private static object _lock;

        /// <summary>
        /// Default Provider Name, which is usually set to automatic.
        /// </summary>
        private static string _defaultprovider = string.Empty;

        /// <summary>
        /// Configuration settings for gateway section.
        /// </summary>
        private static PaymentGatewayServiceSection _section;

        #endregion Members

        /// <summary>
        /// A static constructor used to initialize the manager.
        /// </summary>
        static PaymentProviderManager()
        {
            // The lock object is created before anything else, because Initialize can run from any
            // thread as soon as the type is first used.
            _lock = new object();
            _defaultprovider = string.Empty;
            // The default provider name is read once from the configuration section; afterwards it
            // changes only through DefaultProviderName.
            _defaultprovider = PaymentProviderManager.GatewaySection.DefaultProvider;
        }

        /// <summary>
        /// Gets or sets the DefaultProviderName.
        /// </summary>
        /// <value>The DefaultProviderName.</value>
        public static string DefaultProviderName
        {
            get
            {
                return PaymentProviderManager._defaultprovider;
            }
            set
            {
                // Changing the name makes the next Provider, Providers or GetProvider call reload
                // every provider, because the cached provider's name no longer matches.
                PaymentProviderManager._defaultprovider = value;
            }
        }

        /// <summary>
        /// Gets a flag if the automatic provider was turned on.
        /// </summary>
        /// <value>The UseDatabaseDefault.</value>
        public static bool UseDatabaseDefault
        {
            get
            {
                // This reads the configured value, not DefaultProviderName, so changing
                // DefaultProviderName at run time does not affect it. Comparison ignores case, for
                // example "Automatic" matches.
                return PaymentProviderManager.GatewaySection.DefaultProvider.ToLower() == "automatic";
            }
        }

        /// <summary>
        /// Gets the gateway section.
        /// </summary>
        /// <value>The gateway section.</value>
        private static PaymentGatewayServiceSection GatewaySection
        {
            get
            {
                if (PaymentProviderManager._section == null)
                {
                    // The section is read once and cached for the lifetime of the application
                    // domain.
                    PaymentProviderManager._section = (PaymentGatewayServiceSection)WebConfigurationManager.GetSection("JallavikPaymentGateway");
                }
                return PaymentProviderManager._section;
            }
        }

        /// <summary>
        /// Initialize the provider based on the configuration settings.
        /// </summary>
        private static void Initialize()
        {
            // Double-checked: the outer test avoids taking the lock on the common path, and the
            // inner test stops a second thread from rebuilding providers that another thread has
            // just loaded.
            if (!((PaymentProviderManager._provider != null) && PaymentProviderManager._provider.Name == PaymentProviderManager._defaultprovider))
            {
                lock (PaymentProviderManager._lock)
                {
                    if (!((PaymentProviderManager._provider != null) && (PaymentProviderManager._provider.Name == PaymentProviderManager._defaultprovider)))
                    {
                        // A new collection is built on every reload, so providers from the
                        // previous configuration are dropped rather than merged.
                        PaymentProviderManager._providers = new PaymentGatewayProviderCollection();
                        ProvidersHelper.InstantiateProviders(PaymentProviderManager.GatewaySection.Providers, PaymentProviderManager._providers, typeof(PaymentGatewayProvider));

                        // The collection indexer returns null for an unknown name, which is turned
                        // into a ProviderException instead of a later null reference.
                        PaymentProviderManager._provider = PaymentProviderManager._providers[PaymentProviderManager.DefaultProviderName];
                        if (PaymentProviderManager._provider == null)
                        {
                            throw new ProviderException("Unable to load PaymentGatewayProvider");
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Gets the PaymnetProvider, which was instantiated in the context by the datastore.
        /// </summary>
        /// <value>The Provider.</value>
        public static PaymentGatewayProvider Provider
        {
            get
            {
                // Reloading happens whenever the cached provider is missing or its name differs
                // from DefaultProviderName.
                if (PaymentProviderManager._provider == null || PaymentProviderManager._provider.Name != PaymentProviderManager.DefaultProviderName)
                {
                    PaymentProviderManager.Initialize();
                }

                // Create a new instance of the payment gateway so that the provider can remain in threadsafe state.
                return PaymentProviderManager.GetProviderInstance(PaymentProviderManager._provider);
            }
        }

        /// <summary>
        /// Gets the collection of PaymentProviders, which were instantiated in the context by the datastore.
        /// </summary>
        /// <value>The Providers.</value>
        public static PaymentGatewayProviderCollection Providers
        {
            get
            {
                // This tests _provider.Name and can be reached when _providers is set; both are
                // assigned together in Initialize.
                if (PaymentProviderManager._providers == null || PaymentProviderManager._provider.Name != PaymentProviderManager.DefaultProviderName)
                {
                    PaymentProviderManager.Initialize();
                }

                return PaymentProviderManager._providers;
            }
        }

        /// <summary>
        /// Gets a payment gateway provider by its assigned name.
        /// </summary>
        /// <param name="name">Name of the provider to load.</param>
        /// <returns></returns>
        public static PaymentGatewayProvider GetProvider(string name)
        {
            // Initialization follows the default provider even though a named provider is
            // requested, so the whole collection is loaded before the lookup.
            if (PaymentProviderManager._provider == null || PaymentProviderManager._provider.Name != PaymentProviderManager.DefaultProviderName)
            {
                PaymentProviderManager.Initialize();
            }

            // Create a new instance of the payment gateway so that the provider can remain in threadsafe state.
            return PaymentProviderManager.GetProviderInstance(PaymentProviderManager._providers[name]);
        }

        /// <summary>
        /// Create a new instance of the provider.
        /// </summary>
        /// <param name="provider">The provider instance to use when creating the new instance.</param>
        /// <returns>Returns a new provider instance.</returns>
        private static PaymentGatewayProvider GetProviderInstance(PaymentGatewayProvider provider)
        {
            // Set the new provider's Gateway data to the one of the source's provider.
            PaymentGatewayProvider newProvider = (PaymentGatewayProvider)System.Activator.CreateInstance(provider.GetType());
            // Only GatewayData is shared with the configured instance; per-transaction state such
            // as Amount, Order and Authorization is fresh on each copy. The gateway type must have
            // a public parameterless constructor.
            newProvider.GatewayData = provider.GatewayData;
            return newProvider;
        }
    }
}
