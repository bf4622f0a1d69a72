/*
 * Maps the AnalyticsDataProvider configuration section to its providers collection and a default
 * provider name, which is "Google" when the attribute is absent. The manager instantiates the
 * listed providers and uses Default to pick one.
 */
using System.ComponentModel;
using System.Configuration;
using System.Configuration.Provider;
using System.Web.UI;

namespace Jallavik.Cms.Analytics.Providers
{
    public class AnalyticsDataProviderConfiguration : ConfigurationSection
    {
        [ConfigurationProperty("providers")]
        public ProviderSettingsCollection Providers
        {
            get { return (ProviderSettingsCollection)base["providers"]; }
        }

        [ConfigurationProperty("defaultProvider", DefaultValue = "Google")]
        public string Default
        {
            get { return (string)base["defaultProvider"]; }
            set { base["defaultProvider"] = value; }
        }
    }
}
