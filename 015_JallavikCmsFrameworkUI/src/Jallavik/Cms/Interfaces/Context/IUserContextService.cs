namespace Jallavik.Cms.Interfaces.Context
{
    /// <summary>
    /// Represents a context service for the current user.
    /// </summary>
    public interface IUserContextService
    {
        /// <summary>
        /// Retrieves the member user's display name.
        /// </summary>
        string DisplayName { get; }

        /// <summary>
        /// Retrieves the member user's first name.
        /// </summary>
        string FirstName { get; }
        
        /// <summary>
        /// Retrieves a value that indicates if the user is a CMS user.
        /// </summary>
        bool IsCmsUser { get; }

        /// <summary>
        /// Retrieves a value that indicates if the user is logged in.
        /// </summary>
        bool IsLoggedIn { get; }

        /// <summary>
        /// Retrieves a value indicating if the user is a membership user.
        /// </summary>
        bool IsMembershipUser { get; }

        /// <summary>
        /// Retrieves the member user's last name.
        /// </summary>
        string LastName { get; }

        /// <summary>
        /// Retrieves the user identification number.
        /// </summary>
        long UserId { get; }
    }
}
