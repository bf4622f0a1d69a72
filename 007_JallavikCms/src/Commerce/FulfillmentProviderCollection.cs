/*
 * Typed collection of fulfillment providers that rejects null and providers of any other type, so
 * the indexer's cast to FulfillmentProvider holds for every stored entry.
 */
namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Configuration.Provider;

    public class FulfillmentProviderCollection : ProviderCollection
    {
        public new FulfillmentProvider this[string name]
        {
            get
            {
                // Returns null when no provider has this name.
                return (FulfillmentProvider)base[name];
            }
        }

        public override void Add(ProviderBase provider)
        {
            if (provider == null)
            {
                throw new ArgumentNullException("provider");
            }
            if (!(provider is FulfillmentProvider))
            {
                throw new ArgumentException("Invalid provider type", "provider");
            }
            base.Add(provider);
        }
    }
}
