/*
 * Configuration section that lists the organization providers and names the default one.
 */
using System.Configuration;

namespace Jallavik.Cms.User
{
    public class UserOrganizationDataProviderConfiguration : ConfigurationSection
    {
        [ConfigurationProperty("providers")]
        public ProviderSettingsCollection Providers
        {
            get { return (ProviderSettingsCollection)base["providers"]; }
        }

        /// <summary>
        /// When the attribute is absent, the default provider name is CMS400, and the manager fails
        /// unless a loaded provider has that name.
        /// </summary>
        [ConfigurationProperty("defaultProvider",
            DefaultValue = "CMS400")]
        public string Default
        {
            get { return (string)base["defaultProvider"]; }
            set { base["defaultProvider"] = value; }
        }
    }
}
