namespace Jallavik.Cms.Common.Behaviors.User
{
    using System.Collections.Generic;

    /// <summary>
    /// Defines a method for authenticating a user
    /// </summary>
    public interface ICMSAuthentication
    {
        /// <summary>
        /// Returns whether the credentials are accepted.
        /// </summary>
        bool Authenticate(string username, string password);

        /// <summary>
        /// Takes the user identifier as object, so the caller must pass the form the implementation
        /// expects.
        /// </summary>
        UserData GetUserInformation(object guid);

        List<UserGroupData> GetGroupsUserIsIn(object guid, string username);

        /// <summary>
        /// Reports authentication status as AdSyncData.
        /// </summary>
        AdSyncData GetAuthenticationStatus();
    }
}
