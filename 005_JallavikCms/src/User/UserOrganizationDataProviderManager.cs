/*
 * Builds, once per application domain, the set of organization providers described in the
 * "UserOrganizationDataProvider" configuration section, and picks the default one. Initialization
 * runs from the static constructor on first use of the type. A missing section or default
 * therefore throws at that point and, as a type initializer failure, on every later access too.
 */
using System.Configuration;
using System.Configuration.Provider;
using System.Web.Configuration;

namespace Jallavik.Cms.User
{
    internal class UserOrganizationDataProviderManager
    {
        #region Members
        static private UserOrganizationDataProvider _defaultProvider;
        static private UserOrganizationDataProviderCollection _providers;
        #endregion

        #region ctor
        static UserOrganizationDataProviderManager()
        {
            UserOrganizationDataProviderManager.Initialize();
        }
        #endregion

        #region Helpers
        static private void Initialize()
        {
            UserOrganizationDataProviderConfiguration section = (UserOrganizationDataProviderConfiguration)ConfigurationManager.GetSection("UserOrganizationDataProvider");

            if (section == null)
            {
                throw new ConfigurationErrorsException("UserOrganizationDataProvider configuration section is not set correctly.");
            }

            _providers = new UserOrganizationDataProviderCollection();
            ProvidersHelper.InstantiateProviders(section.Providers, _providers, typeof(UserOrganizationDataProvider));
            // Locked after loading so no code can add providers afterward.
            _providers.SetReadOnly();

            // The indexer yields null when no provider has the configured name, and the check
            // below turns that into a ProviderException.
            _defaultProvider = _providers[section.Default];

            if (_defaultProvider == null)
            {
                throw new ProviderException("Unable to load default UserOrganizationDataProvider");
            }
        }
        #endregion

        #region Properties
        static public UserOrganizationDataProvider Provider
        {
            get { return _defaultProvider; }
        }
        
        static public UserOrganizationDataProviderCollection Providers
        {
            get { return _providers; }
        }
        #endregion
    }
}
