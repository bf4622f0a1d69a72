/*
 * Configuration section holding the list of shipment provider settings and the name of the one to
 * use by default.
 */
using System.Configuration;

namespace Jallavik.Cms.Commerce.Shipment.Provider
{
    public class ShipmentProviderConfiguration : ConfigurationSection
    {
        [ConfigurationProperty("providers")]
        public ProviderSettingsCollection Providers
        {
            get { return (ProviderSettingsCollection)base["providers"]; }
        }

        /// <summary>
        /// When the attribute is absent this built-in name is used, so a provider of that name must
        /// be among those configured.
        /// </summary>
        [ConfigurationProperty("defaultProvider", DefaultValue = "FedExShipmentProvider")]
        public string Default
        {
            get { return (string)base["defaultProvider"]; }
            set { base["defaultProvider"] = value; }
        }
    }
}
