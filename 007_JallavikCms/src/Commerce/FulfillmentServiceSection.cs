/*
 * Configuration section holding the fulfillment providers list and the default provider's name.
 * The name falls back to "Workflow" when the attribute is absent and must be at least one
 * character long.
 */
namespace Jallavik.Cms.Commerce
{
    using System.Configuration;

    public class FulfillmentServiceSection : ConfigurationSection
    {
        [ConfigurationProperty("providers")]
        public ProviderSettingsCollection Providers
        {
            get
            {
                return (ProviderSettingsCollection)this["providers"];
            }
        }

        [StringValidator(MinLength = 1), ConfigurationProperty("defaultProvider", DefaultValue = "Workflow")]
        public string DefaultProvider
        {
            get
            {
                return (string)this["defaultProvider"];
            }
            set
            {
                this["defaultProvider"] = value;
            }
        }
    }
}
