/*
 * Typed provider collection that admits only ShipmentProvider instances and returns them typed
 * when looked up by name.
 */
using System;
using System.Configuration.Provider;

namespace Jallavik.Cms.Commerce.Shipment.Provider
{
    public class ShipmentProviderCollection : ProviderCollection
    {
        /// <summary>
        /// An unknown name yields null, which ShipmentProviderManager checks for.
        /// </summary>
        public new ShipmentProvider this[string name]
        {
            get { return (ShipmentProvider)base[name]; }
        }

        /// <summary>
        /// Rejects null with ArgumentNullException and any other provider type with
        /// ArgumentException.
        /// </summary>
        public override void Add(ProviderBase provider)
        {
            if (provider == null)
                throw new ArgumentNullException("provider");

            if (!(provider is ShipmentProvider))
                throw new ArgumentException
                ("Invalid provider type", "provider");

            base.Add(provider);
        }
    }
}
