/*
 * Sets up the pluggable sink for business analytics events through the ASP.NET provider model. The
 * abstract provider carries the request context and a data access object and leaves Log to
 * subclasses. The collection admits only providers of that type, and the configuration section
 * names the providers and a default. The internal manager reads the businessAnalyticsEventProvider
 * section once, builds the providers, picks the default and answers lookups over a shared static
 * collection.
 */
namespace Jallavik.Cms.Analytics.Providers
{
    using Jallavik.Cms.Framework.Analytics.BusinessAnalytics;
    using Jallavik.Cms.Analytics.InternalSupport.DAL;
	using System;
	using System.Collections;
    using System.Collections.Generic;
    using System.Configuration;
    using System.Configuration.Provider;
    using System.Web.Configuration;

	/// <summary>
	/// BusinessAnalyticsEventProvider
	/// </summary>
    public abstract class BusinessAnalyticsEventProvider : ProviderBase, IBusinessAnalyticsEventProvider, Jallavik.Cms.ICmsObject
	{
		#region Constructors

        public BusinessAnalyticsEventProvider()
		{
		}

		#endregion

		#region Properties

        /// <summary>
        /// Neither the constructor nor this class assigns these two properties. Whoever uses the
        /// provider must set them, and a subclass that logs through the DAL needs it set before
        /// Log.
        /// </summary>
        public Jallavik.Cms.Common.EkRequestInformation RequestInformation { get; set; }

        public IBusinessAnalyticsEventDal BusinessAnalyticsEventDal { get; set; }
		#endregion

		#region Methods

        // IBusinessAnalyticsEventProvider Members
        public abstract void Log(IAnalyticsEventData eventObject);

		#endregion
	}

    public class BusinessAnalyticsEventProviderCollection : ProviderCollection
    {
        /// <summary>
        /// BusinessAnalyticsEventProviderCollection
        /// </summary>
        public BusinessAnalyticsEventProvider this[string name]
        {
            // A name that is not in the collection yields null through the base lookup.
            get { return (BusinessAnalyticsEventProvider)base[name]; }
        }

        /// <summary>
        /// Add
        /// </summary>
        public override void Add(ProviderBase provider)
        {
            // Rejecting other types here keeps the typed indexer's cast from failing later.
            if (provider == null)
                throw new ArgumentNullException("provider");
            if (!(provider is BusinessAnalyticsEventProvider))
                throw new ArgumentException
                    ("Invalid provider type", "provider");
            base.Add(provider);
        }
    }

    public class BusinessAnalyticsEventProviderConfiguration : ConfigurationSection
    {
        /// <summary>
        /// Providers
        /// </summary>
        [ConfigurationProperty("providers")]
        public ProviderSettingsCollection Providers
        {
            get { return (ProviderSettingsCollection)base["providers"]; }
        }
        [ConfigurationProperty("defaultProvider")]
        public string DefaultProvider
        {
            get { return (string)base["defaultProvider"]; }
            set { base["defaultProvider"] = value; }
        }
    }

    internal class BusinessAnalyticsEventProviderManager
    {
        /// <summary>
        /// Static state shared by every caller, filled once by the static constructor.
        /// </summary>
        private static BusinessAnalyticsEventProviderCollection _providers;
        private static BusinessAnalyticsEventProvider _defaultProvider;

        /// <summary>
        /// BusinessAnalyticsEventProviderManager
        /// </summary>
        static BusinessAnalyticsEventProviderManager()
        {
            // The type initializer runs Initialize once, on first use of any member. If it throws,
            // the type stays unusable for the rest of the app domain.
            Initialize();
        }

        /// <summary>
        /// Initialize
        /// </summary>
        private static void Initialize()
        {
            _providers = new BusinessAnalyticsEventProviderCollection();
            BusinessAnalyticsEventProviderConfiguration section = (BusinessAnalyticsEventProviderConfiguration)ConfigurationManager.GetSection("businessAnalyticsEventProvider");

            // With no configuration section, the collection stays empty and writable and the
            // default stays null, so Provider returns null and HasProviders returns false.
            if (section == null)
                return;

            ProvidersHelper.InstantiateProviders(section.Providers,
                                                  _providers, typeof(BusinessAnalyticsEventProvider));
            // Locked after loading so that later callers cannot add or remove providers.
            _providers.SetReadOnly();

            _defaultProvider = _providers[section.DefaultProvider];
         
            // If the configured default name matches no provider, the first provider the
            // collection enumerates becomes the default; with no providers, it stays null.
            if (_defaultProvider == null) 
            {
                IEnumerator ie = _providers.GetEnumerator();
                if (ie.MoveNext())
                { _defaultProvider = ie.Current as BusinessAnalyticsEventProvider; }
            }
        }

        public static BusinessAnalyticsEventProviderCollection Providers
        {
            get { return _providers; }
        }

        public static BusinessAnalyticsEventProvider Provider
        {
            get{ return _defaultProvider; }
        }

        public static List<string> GetProviderList()
        {
            List<string> list = new List<string>();
            IEnumerator ie = _providers.GetEnumerator();
            while (ie.MoveNext())
            {
                BusinessAnalyticsEventProvider provider = (BusinessAnalyticsEventProvider)ie.Current;
                list.Add(provider.Name);
            }
            // Names come back in ascending order under the default string comparison.
            if (list.Count > 0)
            {
                list.Sort();
            }
            return list;
        }

        public static bool HasProviders()
        {
            // True as soon as the collection yields one element.
            return _providers.GetEnumerator().MoveNext();
        }

        /// <summary>
        /// HasProvider
        /// </summary>
        public static bool HasProvider(string providerName)
        {
            // An empty name returns false at once. Matching below is exact and case-sensitive, so
            // the name "sql" does not find a provider named "Sql".
            if (providerName == "")
            {
                return false;
            }
            bool found = false;

            // See if providerName is found in the provider collection
            IEnumerator ie = _providers.GetEnumerator();
            while (ie.MoveNext())
            {
                BusinessAnalyticsEventProvider provider = (BusinessAnalyticsEventProvider)ie.Current;
                if (providerName == provider.Name)
                {
                    found = true;
                    break;
                }
            }
            return found;
        }
    }
}
