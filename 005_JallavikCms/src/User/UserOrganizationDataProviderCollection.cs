/*
 * Provider collection that accepts only UserOrganizationDataProvider instances and returns them
 * already typed from its name indexer.
 */
using System;
using System.Configuration.Provider;

namespace Jallavik.Cms.User
{
    public class UserOrganizationDataProviderCollection : ProviderCollection
    {
        public UserOrganizationDataProvider this[string name]
        {
            get { return (UserOrganizationDataProvider)base[name]; }
        }

        public override void Add(ProviderBase provider)
        {
            if (provider == null) { throw new ArgumentNullException("provider"); }
            // Rejecting other provider types here is what keeps the cast in the indexer from
            // failing.
            if (!(provider is UserOrganizationDataProvider))
            {
                throw new ArgumentException("Invalid provider type", "provider");
            }
            base.Add(provider);
        }
    }
}
