using System;
using System.Runtime.Serialization;
using System.Security.Principal;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Abstract class describing authenticatable data.
    /// </summary>
    [Serializable]
    [DataContract]
    public abstract class Permission
    {
        /// <summary>
        /// Authenticates the data using the specified handler.
        /// </summary>
        /// <param name="handler">The handler.</param>
        public abstract void Authenticate(IAuthenticationHandler handler);

        /// <summary>
        /// Creates the current user permission.
        /// </summary>
        /// <returns>A permission object.</returns>
        public static Permission CreateCurrentUserPermission()
        {
            // Factory methods return the base type so callers need not name the concrete
            // permission types.
            return new CurrentUserPermission();
        }

        /// <summary>
        /// Creates the manual user permission.
        /// </summary>
        /// <param name="userId">The user identifier.</param>
        /// <returns>A permission object.</returns>
        public static Permission CreateManualUserPermission(long userId)
        {
            // The user id is passed through unchecked.
            return new ManualUserPermission(userId);
        }

        /// <summary>
        /// Creates the administrator permission.
        /// </summary>
        /// <returns>A permission object.</returns>
        public static Permission CreateAdministratorPermission()
        {
            return new AdministratorPermission();
        }
    }
}
