using System.Configuration;
using System.Configuration.Provider;
using System.Web.Configuration;
using Jallavik.Cms.Common.Export.Provider;

namespace Jallavik.Cms.Common.Export.Provider
{
    /// <summary>
    /// A class which manages Export Providers.
    /// </summary>
    internal class ExportProviderManager
    {
        private static ExportProvider _defaultProvider;
        private static ExportProviderCollection _providers;

        #region Initialization

        /// <summary>
        /// Statically initializes the default and state of the manager.
        /// </summary>
        static ExportProviderManager () 
        {
            // Runs once per AppDomain. An exception from Initialize surfaces as a
            // TypeInitializationException on first use, and every later access to this type fails
            // the same way.
            Initialize();
        }

        /// <summary>
        /// Initializes the manager.
        /// </summary>
        /// <exception cref="ConfigurationErrorsException">
        /// The ExportProvider configuration section or its default provider is not defined in web.config.
        /// </exception>
        private static void Initialize()
        {
            ExportProviderConfiguration config;

            ConfigurationSection settings = (ExportProviderConfiguration)ConfigurationManager.GetSection("ExportProvider");

            if (settings == null)
            {
                throw new ConfigurationErrorsException("ExportProvider configuration section is not set correctly.");
            }
            else
            {
                config = settings as ExportProviderConfiguration;
            }

            _providers = new ExportProviderCollection();

            // Creates one instance per configured entry and requires each to derive from
            // ExportProvider; the collection's Add repeats that check.
            ProvidersHelper.InstantiateProviders(config.Providers, _providers, typeof(ExportProvider));
            // Frozen after loading, so the shared static collection cannot be altered by callers
            // at run time.
            _providers.SetReadOnly();
            // Must come after instantiation: the default is resolved by name from the loaded
            // providers, and an unknown name returns null.
            _defaultProvider = _providers[config.Default];
            if (_defaultProvider == null)
            {
                // Reports the config file and line of the defaultProvider attribute, so a misnamed
                // default points straight at its source.
                throw new ConfigurationErrorsException("default provider is not specified.", config.ElementInformation.Properties["defaultProvider"].Source, config.ElementInformation.Properties["defaultProvider"].LineNumber);
            }
        }

        #endregion

        #region Members

        /// <summary>
        /// Gets the default export provider.
        /// </summary>
        public static ExportProvider Provider
        {
            get { return _defaultProvider; }
        }

        /// <summary>
        /// Gets the polymorphic list of export providers.
        /// </summary>
        public static ExportProviderCollection Providers
        {
            get { return _providers; }
        }

        #endregion
    }
}
