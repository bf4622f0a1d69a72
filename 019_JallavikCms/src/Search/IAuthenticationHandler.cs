namespace Jallavik.Cms.Search
{
    /// <summary>
    /// This is the base class used by the permission model to perform
    /// authentication against a user.
    /// </summary>
    public interface IAuthenticationHandler
    {
        /// <summary>
        /// Performs authentication of a user to determine if they are authorized to view
        /// private content.
        /// </summary>
        /// <param name="permission">
        /// This object represents an authorization list.  This can be a list of groups a user
        /// has access to, or it can be a list of users that have view permissions to that
        /// feature.
        /// </param>
        /// <remarks>
        /// This method is implemented by this framework.  This contract is provided so that
        /// you have insight into how you can write your custom logic derived from IPermission.
        /// </remarks>
        void Handle(Permission permission);

        /// <summary>
        /// Performs authentication of a user to determine if they are authorized to view
        /// private content.
        /// </summary>
        /// <param name="permission">
        /// This object represents an authorization list.  This can be a list of groups a user
        /// has access to, or it can be a list of users that have view permissions to that
        /// feature.
        /// </param>
        void Handle(ManualUserPermission permission);

        /// <summary>
        /// Performs authentication of a user to determine if they are authorized to view
        /// private content.
        /// </summary>
        /// <param name="permission">
        /// This object represents an authorization list.  This can be a list of groups a user
        /// has access to, or it can be a list of users that have view permissions to that
        /// feature.
        /// </param>
        void Handle(CurrentUserPermission permission);

        /// <summary>
        /// Performs authentication of a user to determine if they are authorized to view
        /// private content.
        /// </summary>
        /// <param name="permission">
        /// This object represents an authorization list.  This can be a list of groups a user
        /// has access to, or it can be a list of users that have view permissions to that
        /// feature.
        /// </param>
        void Handle(AdministratorPermission permission);
    }
}
