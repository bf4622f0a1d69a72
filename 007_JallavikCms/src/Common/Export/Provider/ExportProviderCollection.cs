using System;
using System.Configuration.Provider;

namespace Jallavik.Cms.Common.Export.Provider
{
    /// <summary>
    /// A export provider collection class
    /// </summary>
    internal class ExportProviderCollection : ProviderCollection
    {
        /// <summary>
        /// Add an exporter
        /// </summary>
        /// <param name="provider"></param>
        public override void Add(System.Configuration.Provider.ProviderBase provider)
        {
            if (provider == null)
            {
                throw new ArgumentNullException("provider");
            }
            // Only ExportProvider instances are accepted, so the typed indexer below can cast
            // without checking the type again.
            if (!(provider is ExportProvider))
            {
                throw new ArgumentException("Invalid provider type", "provider");
            }
            base.Add(provider);
        }

        /// <summary>
        /// Looks up an exporter by its name.
        /// </summary>
        public new ExportProvider this[string name]
        {
            get
            {
                // A name that is not registered yields null rather than an exception. Callers must
                // check the result, as the manager does for the default name.
                return (ExportProvider)base[name];
            }
        }
    }
}
