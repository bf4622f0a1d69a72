/*
 * Builds the configured shipment providers from the "shipmentProvider" section and exposes the
 * default one and the whole read-only collection through static properties. The static constructor
 * runs Initialize once before first use. A missing section or an unmatched default name then
 * throws, and the runtime reports it as a TypeInitializationException on every later use of the
 * type. The instance method GetRates runs Initialize again on each call, so providers are rebuilt
 * from configuration before each quote.
 */
using System.Configuration;
using System.Web.Configuration;
using System.Collections.Generic;

namespace Jallavik.Cms.Commerce.Shipment.Provider
{
    public class ShipmentProviderManager
    {
        private static ShipmentProvider _defaultProvider;
        private static ShipmentProviderCollection _providers;

        static ShipmentProviderManager()
        {
            Initialize();
        }

        /// <summary>
        /// Builds into a local collection and assigns both static fields only after the default is
        /// found, so a failing rerun leaves the previous providers in place.
        /// </summary>
        private static void Initialize()
        {
            ShipmentProviderConfiguration section = (ShipmentProviderConfiguration)ConfigurationManager.GetSection("shipmentProvider");
            if (section == null)
            {
                throw new ConfigurationErrorsException("shipmentProvider configuration section is not set correctly.");
            }

            ShipmentProviderCollection providers = new ShipmentProviderCollection();

            ProvidersHelper.InstantiateProviders(section.Providers, providers, typeof(ShipmentProvider));
            // No provider can be added after this.
            providers.SetReadOnly();

            // A name not in the collection gives null. The exception then points to the
            // configuration file and line of the defaultProvider attribute.
            ShipmentProvider defaultProvider = providers[section.Default];

            if (defaultProvider == null)
            {
                throw new ConfigurationErrorsException
                ("default provider is not specified.", section.ElementInformation.Properties["defaultProvider"].Source, section.ElementInformation.Properties["defaultProvider"].LineNumber);
            }

            _providers = providers;
            _defaultProvider = defaultProvider;
        }

        /// <summary>
        /// Get a list of shipping rates for a specific order.
        /// </summary>
        public List<ShippingOptionData> GetRates(IEnumerable<ShippingMethodData> expectedOptions,
                                                 AddressData origin,
                                                 AddressData destination,
                                                 Weight weight,
                                                 Dimensions dimensions)
        {
            // Each call creates new provider instances, so any per-instance state, such as cached
            // request information, starts over.
            Initialize();
            return _defaultProvider.GetRates(expectedOptions, origin, destination, weight, dimensions);
        }

        public static ShipmentProvider Provider
        {
            get { return _defaultProvider; }
        }

        public static ShipmentProviderCollection Providers
        {
            get { return _providers; }
        }
    }
}
