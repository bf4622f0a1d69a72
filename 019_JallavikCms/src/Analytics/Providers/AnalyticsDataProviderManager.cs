using System;
using System.Collections;
using System.Collections.Generic;
using System.Configuration;
using System.Configuration.Provider;
using System.Web;
using System.Web.Configuration;
using System.Web.UI;
using Jallavik.Cms;
using Jallavik.Cms.Analytics;
using Jallavik.Cms.Caching;
using Jallavik.Cms.Common;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Analytics.Providers
{
    /// <summary>
    /// Provides management of the current Analytics Provider
    /// </summary>
    public class AnalyticsDataProviderManager
    {
        /// <summary>
        /// Both fields are filled once by the static constructor and are never reassigned after it.
        /// </summary>
        private static AnalyticsDataProvider _defaultProvider = null;
        private static AnalyticsDataProviderCollection _providers = null;

        /// <summary>
        ///  Default constructor creates the defined Analytics Data Provider
        /// </summary>
        static AnalyticsDataProviderManager()
        {
            // Runs once per application domain; if the configuration section is missing, the
            // exception surfaces as a TypeInitializationException and every later use of this
            // class fails too.
            Initialize();
        }

        /// <summary>
        /// Initialize the analytics data providers
        /// </summary>
        private static void Initialize()
        {
            AnalyticsDataProviderConfiguration analyticsSection = (AnalyticsDataProviderConfiguration)ConfigurationManager.GetSection("AnalyticsDataProvider");

            if (analyticsSection == null)
            {
                throw new ConfigurationErrorsException("AnalyticsDataProvider configuration section is not set correctly.");
            }

            // The collection is filled before SetReadOnly is called, because Add is no longer
            // allowed afterwards.
            AnalyticsDataProviderManager._providers = new AnalyticsDataProviderCollection();

            // the type at the end of the line is the expected type definition.
            ProvidersHelper.InstantiateProviders(analyticsSection.Providers, AnalyticsDataProviderManager._providers, typeof(AnalyticsDataProvider));

            // Locks the collection so the shared static list cannot change after start-up.
            _providers.SetReadOnly();

            // set the default provider
            if (_providers[analyticsSection.Default] != null)
                _defaultProvider = _providers[analyticsSection.Default];
        }

        /// <summary>
        /// Return the Provider
        /// </summary>
        public static AnalyticsDataProvider Provider
        {
            // Null when the configured default name matches no provider, so callers must check the
            // result.
            get { return _defaultProvider; }
        }

        /// <summary>
        /// Return the Provider collection
        /// </summary>
        public static AnalyticsDataProviderCollection Providers
        {
            get { return _providers; }
        }

        /// <summary>
        /// Get a list of Analytics Providers.
        /// </summary>
        public static List<string> GetProviderList()
        {
            List<string> providers = new List<string>();
            IEnumerator providerCollection = AnalyticsDataProviderManager.Providers.GetEnumerator();
            while (providerCollection.MoveNext())
            {
                AnalyticsDataProvider provider = (AnalyticsDataProvider)providerCollection.Current;
                providers.Add(provider.Name);
            }
            // The names are sorted so the list comes back in a stable order for display.
            if (providers.Count > 0)
            {
                providers.Sort();
            }
            return providers;
        }

        /// <summary>
        /// Get a list of sites associated with a provider.
        /// </summary>
        /// <param name="provider">The provider.</param>
        /// <returns></returns>
        public static List<string> GetProviderSiteList(string provider)
        {
            List<string> providers = new List<string>();
            IEnumerator providerCollection = AnalyticsDataProviderManager.Providers.GetEnumerator();
            while (providerCollection.MoveNext())
            {
                AnalyticsDataProvider dataProvider = (AnalyticsDataProvider)providerCollection.Current;
                // Names compare case-insensitively; a null provider argument throws here unless
                // the collection is empty.
                if (provider.ToLower() == dataProvider.Name.ToLower())
                {
                    providers.Add(dataProvider.GetURL());
                }
            }
            if (providers.Count > 0)
            {
                providers.Sort();
            }
            return providers;
        }

        /// <summary>
        /// Get the type for a provider
        /// </summary>
        /// <param name="provider">The provider.</param>
        /// <returns></returns>
        public static string GetProviderType(string provider)
        {
            // Returns an empty string rather than null when no provider has this name.
            string providerType = "";
            IEnumerator providerCollection = AnalyticsDataProviderManager.Providers.GetEnumerator();
            while (providerCollection.MoveNext())
            {
                AnalyticsDataProvider dataProvider = (AnalyticsDataProvider)providerCollection.Current;
                if (provider.ToLower() == dataProvider.Name.ToLower())
                {
                    providerType = dataProvider.GetType().ToString();
                    break;
                }
            }
            return providerType;
        }

        /// <summary>
        /// Gets all Beacon Data.
        /// </summary>
        /// <param name="host">The host name.</param>
        /// <returns></returns>
        public static List<BeaconData> GetBeaconData(string host)
        {
            List<BeaconData> beaconDataList = new List<BeaconData>();
            IEnumerator providerCollection = AnalyticsDataProviderManager.Providers.GetEnumerator();
            while (providerCollection.MoveNext())
            {
                AnalyticsDataProvider dataProvider = (AnalyticsDataProvider)providerCollection.Current;
                string siteUrl = dataProvider.GetURL().ToLower();
                siteUrl = siteUrl.Replace("http://", "");
                siteUrl = siteUrl.Replace("https://", "");
                if (siteUrl.EndsWith("/"))
                {
                    siteUrl = siteUrl.Substring(0, siteUrl.Length - 1);
                }
                
                // Several providers can share one site, so every match contributes its data.
                if (host == siteUrl)
                {
                    BeaconData beaconData = dataProvider.GetBeaconData();
                    if (beaconData != null)
                    {
                        beaconDataList.Add(beaconData);
                    }
                }
            }

            return beaconDataList;
        }

        /// <summary>
        /// Gets the Beacon Data by ProviderType.
        /// </summary>
        /// <param name="host">The host name.</param>
        /// <returns></returns>
        /// <param name="providerType">The provider type.</param>
        public static List<BeaconData> GetBeaconData(string host, Type providerType)
        {
            List<BeaconData> results = GetBeaconData(host);

            return results.FindAll(delegate(BeaconData d)
                                    {
                                        // Types are compared by their full name text, not by
                                        // reference.
                                        return (d.ProviderType.ToString() == providerType.ToString());
                                    }
            );
        }
        

        /// <summary>
        /// Returns true if the site has record for Analytics data provider.
        /// </summary>
        public static bool HasProviders()
        {
            IEnumerator providerCollection = AnalyticsDataProviderManager.Providers.GetEnumerator();
            // True as soon as one provider is configured.
            return providerCollection.MoveNext();
        }

        /// <summary>
        /// Determines whether [is provider valid] [the specified provider name].
        /// </summary>
        /// <param name="providerName">Name of the provider.</param>
        public static bool HasProvider(string providerName)
        {
            // A null name passes this check and then throws at ToLower, unless no providers are
            // configured.
            if (providerName == "")
            {
                return false;
            }
        
            bool isValid = false;
            IEnumerator providerCollection = AnalyticsDataProviderManager.Providers.GetEnumerator();
            while (providerCollection.MoveNext())
            {
                AnalyticsDataProvider dataProvider = (AnalyticsDataProvider)providerCollection.Current;
                if (providerName.ToLower() == dataProvider.Name.ToLower())
                {
                    isValid = true;
                    break;
                }
            }
            return isValid;

        }

        /// <summary>
        /// Gets the site providers associated with the current site url passed in from back-end.
        /// DO NOT USE THIS FUNCTION IN FRONT-END AS IT WILL RETURN EMPTY LIST SINCE THE URL
        /// DON'T MATCH.
        /// </summary>
        /// <param name="siteUrl">The site URL.</param>
        /// <returns></returns>
        public static List<string> GetSiteProviders(string siteUrl)
        {
            //When disable analytic
            if (siteUrl == "")
            {
                return new List<string>();
            }

            List<string> providers = new List<string>();
            IEnumerator providerCollection = AnalyticsDataProviderManager.Providers.GetEnumerator();
            while (providerCollection.MoveNext())
            {
                AnalyticsDataProvider dataProvider = (AnalyticsDataProvider)providerCollection.Current;
                string redirectTo = dataProvider.GetURL().ToLower();
                redirectTo = redirectTo.Replace("http://", "");
                redirectTo = redirectTo.Replace("https://", "");
                if (redirectTo.EndsWith("/"))
                {
                    redirectTo = redirectTo.Substring(0, redirectTo.Length - 1);
                }
                // Trims one trailing slash from siteUrl; after the first pass the slash is gone,
                // so later passes leave it unchanged.
                if (siteUrl.EndsWith("/"))
                {
                    siteUrl = siteUrl.Substring(0, siteUrl.Length - 1);
                }

                // siteUrl keeps any scheme it was given, so it matches only when passed as a bare
                // host such as "example.org".
                if (siteUrl.ToLower() == redirectTo)
                {
                    providers.Add(dataProvider.Name);
                }
            }
            return providers;
        }
    }
}
