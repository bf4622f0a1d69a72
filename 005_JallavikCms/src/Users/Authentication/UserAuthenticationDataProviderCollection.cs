/*
 * A provider collection that accepts only UserAuthenticationDataProvider instances, which lets its
 * indexer cast stored providers without checking their type.
 */
using System;
using System.Configuration.Provider;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Users.Authentication
{
    public class UserAuthenticationDataProviderCollection : ProviderCollection
    {
        #region Properties

        public new UserAuthenticationDataProvider this[string name]
        {
            get
            {
                // The base indexer returns null for an unknown name, and the cast passes that null
                // through.
                return (UserAuthenticationDataProvider)base[name];
            }
        }

        #endregion

        #region Helpers

        /// <summary>
        /// Null providers and providers of the wrong type are rejected here, before the base class
        /// stores the provider under its name.
        /// </summary>
        public override void Add(ProviderBase provider)
        {
            if (provider == null)
                throw new ArgumentNullException("provider");

            if (!(provider is UserAuthenticationDataProvider))
                throw new ArgumentException("Invalid provider type", "provider");

            base.Add(provider);
        }

        #endregion
    }
}
