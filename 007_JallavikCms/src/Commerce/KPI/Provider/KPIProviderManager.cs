using System.Configuration;
using System.Web.Configuration;

namespace Jallavik.Cms.Commerce.KPI.Provider
{
    /// <summary>
	/// Provides access to KPI providers defined in the configuration file
	/// </summary>
    internal class KPIProviderManager
	{
		/// <summary>
		/// This function sets up a default provider using the ASP.NET ProvidersHelper.
		/// </summary>
        static void Initialize()
        {
            // The section name is case-sensitive and must match the configuration registration.
            KPIProviderConfiguration configSection = (KPIProviderConfiguration)ConfigurationManager.GetSection("KPIProvider");

            if (configSection == null)
            {
                throw new ConfigurationErrorsException("KPIProvider configuration section is not set correctly.");
            }
            _providers = new KPIProviderCollection();
            // Every configured entry must derive from KPIProvider, or instantiation fails.
            ProvidersHelper.InstantiateProviders(configSection.Providers, _providers, typeof(KPIProvider));

            // After this point the shared collection cannot be changed.
            _providers.SetReadOnly();

        }
        /// <summary>
        /// Static constructor- calls support functions to create a default provider and available provider list.
        /// </summary>
        static KPIProviderManager()
        {
            // A configuration error here makes the type unusable for the lifetime of the
            // AppDomain.
            Initialize();
        }

        static KPIProviderCollection _providers;

        /// <summary>
        /// This function retrieves a collection of available KPI Providers.
        /// </summary>
        public static KPIProviderCollection Providers
        {
            get { return _providers; }
        }
    }
}
