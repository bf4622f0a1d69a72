using System;
using System.Configuration.Provider;

namespace Jallavik.Cms.Commerce.PasswordValidation.Provider
{
	/// <summary>
	/// Represents a collection of Password Validation provider objects that can be accessed by key. Through
	/// this collection you can delete, add, and clear PasswordValidation Providers.
	/// </summary>
	internal class PasswordValidationProviderCollection : ProviderCollection
	{
        /// <summary>
        /// Provider for a specified key.
        /// </summary>
        /// <param name="name">String providing access to the Provider.</param>
        /// <returns>Returns a Provider for a specified key.</returns>
        public new PasswordValidationProvider this[string name]
        {
            get
            {
                // The cast throws InvalidCastException only if a non-PasswordValidationProvider
                // got in, which Add prevents; a missing name yields null.
                return (PasswordValidationProvider)base[name];
            }
        }
        /// <summary>
        /// Adds a Provider to a PasswordValidationProviderCollection.
        /// </summary>
        /// <param name="provider">The PasswordValidationProvider to add to the collection.</param>
        public override void Add(ProviderBase provider)
        {
            if (provider == null)
            {
                throw new ArgumentNullException("provider");
            }
            // The type is checked here so the indexer's cast can never fail on an entry that is
            // present.
            if (!(provider is PasswordValidationProvider))
            {
                throw new ArgumentException("Invalid provider type", "provider");
            }
            // After SetReadOnly the base Add throws NotSupportedException, so providers can only
            // be added during initialization.
            base.Add(provider);
        }
    }
}
