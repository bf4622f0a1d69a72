/*
 * Loads cache providers from the "jallavik.cacheProvider" configuration section and exposes them
 * through static members of CacheProviderManager. CacheConfiguration maps the section's providers,
 * settings and defaultProvider entries. The manager's static constructor turns the provider
 * settings into a CacheProviderCollection, which accepts only CacheProvider instances, then
 * freezes that collection and picks the default provider by name. Each CacheProvider reads an
 * optional cacheTimeSeconds value in Initialize before passing the configuration on to
 * ProviderBase. Callers store and read values through the abstract Add, Put, Get, Remove and Clear
 * members of whichever provider Provider returns.
 */
namespace Jallavik.Cms.Caching.Provider
{
    using System;
    using System.Configuration.Provider;
    using System.Collections.Specialized;
    using System.Web.Configuration;
    using System.Configuration;
    using System.Web.Caching;
    using Jallavik.Cms.Common;

    /// <summary>
    /// A cache provider abstract base class.  This class can be inherited to
    /// create additional cache providers.
    /// </summary>

    public abstract class CacheProvider : ProviderBase
    {
        /// <summary>
        /// Cache lifetime in seconds. Initialize sets it from cacheTimeSeconds; when that key is
        /// missing or not an integer, it keeps its current value, which is 0 unless set.
        /// </summary>
        public int CacheSeconds { get; set; }

        public abstract int Count
        {
            get;
        }
        public abstract void Add(string key, object value);
        public abstract void Add(string key, object value,TimeSpan slidingExpiration);
        public abstract void Put(string key, object value);
        public abstract void Put(string key, object value, TimeSpan slidingExpiration);
        public abstract void Put(string key, object value, DateTime absoluteExpiration);
        public abstract void Put(string key, object value, CacheItemPriority priority);
        public abstract void Put(string key, object value, string[] cacheSegmentKeys);
        public abstract void Put(string key, object value, string[] cacheSegmentKeys, TimeSpan slidingExpiration);
        public abstract void Put(string key, object value, string[] cacheSegmentKeys, DateTime absoluteExpiration);
        public abstract void Put(string key, object value, CacheDependency dependency);
        public abstract void Put(string key, object value, CacheDependency dependency, TimeSpan slidingExpiration);
        public abstract object Get(string key);
        public abstract void Remove(string key);
        public abstract void Clear();
        
        /// <summary>
        /// Initialize cache provider.
        /// </summary>
        /// <param name="name">
        /// Name of cache provider.
        /// </param>
        /// <param name="config">
        /// Name/value pairs that represent cache provider configuration values.
        /// </param>

        public override void Initialize(string name, NameValueCollection config)
        {
            // Make sure config is present
            if (config == null)
                throw new ArgumentNullException("config");
            
            // A value such as "300" sets CacheSeconds to 300. "abc" or "1.5" fails TryParse and
            // leaves CacheSeconds unchanged, with no error raised.
            if (config.Count > 0 && config["cacheTimeSeconds"] != null)
            {
                int tcache;
                if (Int32.TryParse(config["cacheTimeSeconds"], out tcache))
                {
                    CacheSeconds = tcache;
                }
            }

            // Called last, so the base class records the provider's name and description.
            // ProviderBase throws on a null or empty name and on a second Initialize of the same
            // instance.
            base.Initialize(name, config);
        }
    }

    public class CacheConfiguration : ConfigurationSection
    {
        /// <summary>
        /// Defines the ProvideSettings Collection
        /// </summary>
        [ConfigurationProperty("providers")]
        public ProviderSettingsCollection Providers
        {
            get { return (ProviderSettingsCollection)base["providers"]; }
        }

        [ConfigurationProperty("settings")]
        public NameValueConfigurationCollection Settings
        {
            get  { return (NameValueConfigurationCollection)base["settings"]; }
        }

        /// <summary>
        /// Name of the provider that CacheProviderManager exposes as Provider. ProviderBase rejects
        /// empty names, so the empty default never matches a provider and the section must set this
        /// attribute.
        /// </summary>
        [ConfigurationProperty("defaultProvider", DefaultValue = "")]
        public string Default
        {
            get { return (string)base["defaultProvider"];  }
            set { base["defaultProvider"] = value; }
        }
    }

    [Serializable]
    public class CacheProviderCollection : ProviderCollection
    {
        public CacheProvider this[string name]
        {
            get { return (CacheProvider)base[name]; }
        }

        /// <summary>
        /// ProvidersHelper.InstantiateProviders adds providers through this override, so a
        /// configured type that does not derive from CacheProvider fails here with
        /// ArgumentException.
        /// </summary>
        public override void Add(ProviderBase provider)
        {
            if (provider == null)
                throw new ArgumentNullException("provider");

            if (!(provider is CacheProvider))
                throw new ArgumentException("Invalid provider type", "provider");

            base.Add(provider);
        }
    }

    public class CacheProviderManager
    {
        private static CacheProviderCollection _providers;
        private static CacheProvider _defaultProvider;

        /// <summary>
        /// Runs once, on the first use of any static member. If Initialize throws, the type fails
        /// to initialize and every later access fails as well.
        /// </summary>
        static CacheProviderManager()
        {
            Initialize();
        }

        private static void Initialize()
        {
            // The section has to be registered as "jallavik.cacheProvider".
            CacheConfiguration sectionName = (CacheConfiguration)ConfigurationManager.GetSection("jallavik.cacheProvider");

            if (sectionName == null)
                throw new ConfigurationErrorsException("cacheConfiguration configuration section is not set correctly.");

            _providers = new CacheProviderCollection();
            // Creates and initializes one provider per configured element, and each one passes
            // through CacheProviderCollection.Add. SetReadOnly then blocks any later Add.
            ProvidersHelper.InstantiateProviders(sectionName.Providers, _providers, typeof(CacheProvider));
            _providers.SetReadOnly();

            // The ProviderCollection lookup returns null for an empty or unknown name. The check
            // below turns that null into a configuration error that points at the attribute's file
            // and line.
            _defaultProvider = _providers[sectionName.Default];
            
            if (_defaultProvider == null)
                throw new ConfigurationErrorsException("default cache provider is not specified.", sectionName.ElementInformation.Properties["defaultProvider"].Source, sectionName.ElementInformation.Properties["defaultProvider"].LineNumber);
        }

        /// <summary>
        /// The current cache provider, wired in through config
        /// </summary>

        public static CacheProvider Provider { get { return _defaultProvider; } }

        /// <summary>
        /// A ProviderCollection of cache providers.
        /// </summary>

        public static CacheProviderCollection Providers { get { return _providers; } }
    }
}
