using System;
using System.Configuration.Provider;

namespace Jallavik.Cms.Commerce.KPI.Provider
{
    /// <summary>
    /// Represents a collection of KPI provider objects that can be accessed by key. Through
    /// this collection you can delete, add, and clear KPI Providers.
    /// </summary>
    public class KPIProviderCollection : ProviderCollection
    {
        /// <summary>
        /// Provider for a specified key.
        /// </summary>
        /// <param name="name">String providing access to the KPI Provider.</param>
        /// <returns>Returns a KPIProvider for a specified key.</returns>
        public new KPIProvider this[string name]
        {
            get
            {
                // A name with no provider yields null, and Add guarantees the cast for entries
                // that are present.
                return (KPIProvider)base[name];
            }
        }
        /// <summary>
        /// Adds a KPI Provider to a KPIProviderCollection.
        /// </summary>
        /// <param name="provider">The KPIProvider to add to the collection.</param>
        public override void Add(ProviderBase provider)
        {
            if (provider == null)
            {
                throw new ArgumentNullException("provider");
            }
            // Only KPIProvider instances are accepted, so the typed indexer is always valid.
            if (!(provider is KPIProvider))
            {
                throw new ArgumentException("Invalid provider type", "provider");
            }
            // Once SetReadOnly has been called, this throws.
            base.Add(provider);
        }
    }
}
