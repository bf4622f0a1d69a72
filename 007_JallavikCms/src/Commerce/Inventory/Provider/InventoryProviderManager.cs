using System.Configuration;
using System.Web.Configuration;

namespace Jallavik.Cms.Commerce.Inventory.Provider
{
    /// <summary>
    /// Provides access to inventory providers defined in the configuration file
    /// </summary>
    public class InventoryProviderManager
    {
        /// <summary>
        /// This function sets up a default provider using the ASP.NET ProvidersHelper.
        /// </summary>
        static void Initialize()
        {
            // GetSection returns null when the section is not registered, and that case is
            // reported below.
            InventoryProviderConfiguration inventoryprovidersection = (InventoryProviderConfiguration)System.Configuration.ConfigurationManager.GetSection("inventoryProvider");

            if (inventoryprovidersection == null)
            {
                throw new ConfigurationErrorsException("InventoryProvider configuration section is not set correctly.");
            }
            _providers = new InventoryProviderCollection();
            ProvidersHelper.InstantiateProviders(inventoryprovidersection.Providers, _providers, typeof(InventoryProvider));

            // This makes the static collection immutable before it is exposed.
            _providers.SetReadOnly();

            // Looking up an unknown name returns null, which the check below turns into an error
            // that gives the source file and line.
            _defaultProvider = _providers[inventoryprovidersection.Default];

            if (_defaultProvider == null)
            {
                throw new ConfigurationErrorsException("default provider is not specified.", inventoryprovidersection.ElementInformation.Properties["defaultProvider"].Source, inventoryprovidersection.ElementInformation.Properties["defaultProvider"].LineNumber);
            }

        }

        /// <summary>
        /// Static constructor- calls support functions to create a default provider and available provider list.
        /// </summary>
        static InventoryProviderManager()
        {
            // Initialization failures are cached as TypeInitializationException for the rest of
            // the AppDomain's life.
            Initialize();
        }

        static InventoryProvider _defaultProvider;

        /// <summary>
        /// This function retrieves the default Inventory Provider. If no default provider is set, this function returns null.
        /// </summary>
        public static InventoryProvider Provider
        {
            get { return _defaultProvider; }
        }

        static InventoryProviderCollection _providers;

        /// <summary>
        /// This function retrieves a collection of available Inventory Providers.
        /// </summary>
        public static InventoryProviderCollection Providers
        {
            get { return _providers; }
        }
    }
}
