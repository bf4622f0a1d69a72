using System.Configuration;

namespace Jallavik.Cms.Common.Export.Provider
{
    /// <summary>
    /// A export provider configuration class, which inherits from the C.S. configuration class.
    /// </summary>
    public class ExportProviderConfiguration : System.Configuration.ConfigurationSection
    {
        /// <summary>
        /// A collection of export providers and their configurations.
        /// </summary>
        [ConfigurationProperty("providers")]
        public ProviderSettingsCollection Providers
        {
            get 
            {
                // Holds the raw provider settings from the "providers" element; the manager turns
                // these into provider instances.
                return (ProviderSettingsCollection)this["providers"]; 
            }
        }

        /// <summary>
        /// The name of the default exporter.
        /// </summary>
        [ConfigurationProperty("defaultProvider", DefaultValue = "JallavikExportProvider")]
        public string Default
        {
            get 
            { 
                // Falls back to "JallavikExportProvider" when the attribute is absent. A provider
                // with that name must then be configured, or the manager's initialization fails.
                return (string)base["defaultProvider"]; 
            }
            set 
            { 
                base["defaultProvider"] = value; 
            }
        }
    }
}
