/*
 * Configuration section holding only the list of authentication data provider settings, read by
 * the authentication manager.
 */
using System.Configuration;

namespace Jallavik.Cms.Users.Authentication
{
    public class UserAuthenticationProviderConfiguration : ConfigurationSection
    {
        [ConfigurationProperty("providers")]
        public ProviderSettingsCollection Providers
        {
            get { return (ProviderSettingsCollection)base["providers"]; }
        }
    }
}
