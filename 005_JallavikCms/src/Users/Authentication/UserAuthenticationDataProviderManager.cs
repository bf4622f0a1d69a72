/*
 * Loads the authentication data providers listed in the "userAuthenticationData" configuration
 * section into a read-only collection. The static constructor runs this once, on first use of the
 * type. Unlike the organization manager, it chooses no default provider, so callers pick one from
 * Providers themselves.
 */
using System.Configuration;
using System.Web.Configuration;

namespace Jallavik.Cms.Users.Authentication
{
    public class UserAuthenticationDataProviderManager
    {
        #region Members
        static private UserAuthenticationDataProviderCollection _providers;
        #endregion

        #region ctor
        static UserAuthenticationDataProviderManager()
        {
            UserAuthenticationDataProviderManager.Initialize();
        }
        #endregion

        #region Helpers
        static private void Initialize()
        {
            // A missing section throws here, inside the type initializer, so every later access to
            // the class fails as well.
            UserAuthenticationProviderConfiguration section = (UserAuthenticationProviderConfiguration)ConfigurationManager.GetSection("userAuthenticationData");

            if (section == null)
            {
                throw new ConfigurationErrorsException("UserAuthenticationDataProvider configuration section is not set correctly.");
            }

            _providers = new UserAuthenticationDataProviderCollection();
            ProvidersHelper.InstantiateProviders(section.Providers, _providers, typeof(UserAuthenticationDataProvider));
            _providers.SetReadOnly();
        }
        #endregion

        #region Properties
        static public UserAuthenticationDataProviderCollection Providers
        {
            get { return _providers; }
        }
        #endregion
    }
}
