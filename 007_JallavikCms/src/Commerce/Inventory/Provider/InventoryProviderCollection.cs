using System;
using System.Configuration.Provider;

namespace Jallavik.Cms.Commerce.Inventory.Provider
{
    /// <summary>
    /// Represents a collection of Inventory provider objects that can be accessed by key. Through
    /// this collection you can delete, add, and clear Inventory Providers.
    /// </summary>
    public class InventoryProviderCollection : ProviderCollection
    {
        /// <summary>
        /// Provider for a specified key.
        /// </summary>
        /// <param name="name">String providing access to the Inventory Provider.</param>
        /// <returns>Returns a InventoryProvider for a specified key.</returns>
        public new InventoryProvider this[string name]
        {
            get
            {
                // A name that matches no provider returns null.
                return (InventoryProvider)base[name];
            }
        }

        /// <summary>
        /// Adds a Inventory Provider to a InventoryProviderCollection.
        /// </summary>
        /// <param name="provider">The InventoryProvider to add to the collection.</param>
        public override void Add(ProviderBase provider)
        {
            if (provider == null)
            {
                throw new ArgumentNullException("provider");
            }
            // Rejecting other provider types keeps the indexer's cast safe.
            if (!(provider is InventoryProvider))
            {
                throw new ArgumentException("Invalid provider type", "provider");
            }
            base.Add(provider);
        }
    }
}
