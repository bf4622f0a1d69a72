using System;
using System.Configuration.Provider;
using System.Diagnostics.CodeAnalysis;
using System.Web.UI;

namespace Jallavik.Cms.Analytics.Providers
{
    /// <summary>
    /// A collection of AnalyticsProviders.
    /// </summary>
    [Serializable()]
    public class AnalyticsDataProviderCollection : ProviderCollection
    {
        /// <summary>
        /// Add a new AnalyticsDataProvider to the collection.
        /// </summary>
        /// <param name="provider">The AnalyticsDataProvider to add.</param>
        public override void Add(ProviderBase provider)
        {
            // Rejects null before the type check so the caller gets ArgumentNullException rather
            // than a type error.
            if (provider == null)
            {
                throw new ArgumentNullException("provider");
            }

            // Only analytics providers may be added, which is what lets the indexer below cast
            // without checking.
            if (!(provider is AnalyticsDataProvider))
            {
                throw new ArgumentException("Invalid provider type", "provider");
            }

            base.Add(provider);
        }

        /// <summary>
        /// Gets a AnalyticsDataProvider by name.
        /// </summary>
        public new AnalyticsDataProvider this[string name]
        {
            // Returns null when no provider has this name, as the base lookup does.
            get { return (AnalyticsDataProvider)base[name]; }
        }
    }
}
