/*
 * Reads the "webSearch" configuration section, creates every provider it lists and returns the one
 * named as the default, keeping it in a static field after the first successful load.
 * SearchProviderSection exposes the provider list and the default name. Load throws
 * ProviderException when the section is missing or the default name matches no configured
 * provider.
 */
namespace Jallavik.Cms.WebSearch
{
    using System.Configuration;
    using System.Configuration.Provider;
    using System.Web.Configuration;

    /// <summary>
    /// The WebSearch providers that the site's configuration names (section "webSearch"): they are
    /// created once, and Provider is the default one.
    /// </summary>
    public static class Manager
    {
        private static readonly object Sync = new object();

        private static Provider provider;

        /// <summary>
        /// The default provider of the "webSearch" section.
        /// </summary>
        public static Provider Provider
        {
            get
            {
                // The outer test skips the lock once loaded, and the inner test stops a thread
                // that waited on Sync from loading a second time. If Load throws, provider stays
                // null, so the next access tries again.
                if (provider == null)
                {
                    lock (Sync)
                    {
                        if (provider == null)
                        {
                            provider = Load();
                        }
                    }
                }

                return provider;
            }
        }

        private static Provider Load()
        {
            var section = ConfigurationManager.GetSection(SearchProviderSection.SectionName) as SearchProviderSection;
            if (section == null)
            {
                throw new ProviderException("The configuration has no " + SearchProviderSection.SectionName + " section.");
            }

            var providers = new ProviderCollection();
            // Each listed provider is created, checked against the Provider type and added to the
            // collection under its name.
            ProvidersHelper.InstantiateProviders(section.Providers, providers, typeof(Provider));
            // The "as" cast gives null for an unknown name, so one check covers a missing entry.
            var defaultProvider = providers[section.DefaultProvider] as Provider;
            if (defaultProvider == null)
            {
                throw new ProviderException("The WebSearch provider " + section.DefaultProvider + " is not configured.");
            }

            return defaultProvider;
        }
    }

    /// <summary>
    /// The "webSearch" section: the WebSearch providers and the name of the default one.
    /// </summary>
    public class SearchProviderSection : ConfigurationSection
    {
        public const string SectionName = "webSearch";

        [ConfigurationProperty("providers")]
        public ProviderSettingsCollection Providers
        {
            get { return (ProviderSettingsCollection)base["providers"]; }
        }

        /// <summary>
        /// When the attribute is absent, "MSIndexDialectServer" is used, and a provider with that
        /// name must then be configured.
        /// </summary>
        [ConfigurationProperty("defaultProvider", DefaultValue = "MSIndexDialectServer")]
        public string DefaultProvider
        {
            get { return (string)base["defaultProvider"]; }
            set { base["defaultProvider"] = value; }
        }
    }
}
