using System;

namespace Jallavik.Cms.Users.Authentication
{
    /// <summary>
    /// Represents an object responsible for retrieving user data. 
    /// When implementing this interface, be sure to fill in all 
    /// properties of UserData that your application will need.
    /// </summary>
    public interface IAuthenticationUserDataManager
    {
        /// <summary>
        /// Get user data for the specified user.
        /// </summary>
        /// <param name="authenticationTypeId">The authentication type id of the user.</param>
        /// <param name="userKey">The username of the user.</param>
        /// <returns>The user data.</returns>
        UserData GetUserData(long authenticationTypeId, String userKey);
    }
}
