/*
 * Returns user data for a key by picking the configured authentication data provider whose type id
 * matches and asking it for the user. Method entry and exit are logged on every path. Errors are
 * logged and rethrown.
 */
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Users.Authentication
{
    public class AuthenticationUserDataManager : IAuthenticationUserDataManager
    {
        #region IAuthenticationUserDataManager Members

        public UserData GetUserData(long authenticationTypeId, string userKey)
        {
            Log.WriteStartMethod();
            try
            {
                UserData userData = null;

                UserAuthenticationDataProvider provider = this.GetProvider(authenticationTypeId);
                // When no provider is registered for the type id, null is returned instead of an
                // exception.
                if (null != provider)
                {
                    userData = provider.GetUserData(userKey);
                }

                return userData;
            }
            catch (System.Exception ex)
            {
                Log.WriteError(ex);
                throw;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        #endregion

        #region Private Helpers

        private UserAuthenticationDataProvider GetProvider(long authenticationTypeId)
        {
            // This is a linear scan on every call. If several providers share a type id, the first
            // in collection order wins.
            foreach (UserAuthenticationDataProvider provider in Users.Authentication.UserAuthenticationDataProviderManager.Providers)
            {
                if (provider.AuthenticationTypeId == authenticationTypeId)
                {
                    return provider;
                }
            }
            return null;
        }

        #endregion
    }
}
