/*
 * Answers who made the current request. Each property reads the request information again, and the
 * name properties load the user's record only while someone is signed in, so they return empty
 * strings for a guest.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Framework.UI.Services
{
    /// <summary>
    /// The user of the current request: who is signed in comes from the request information, the
    /// names from the user's record (UserContext.GetCurrentUser) while one is signed in.
    /// </summary>
    public class UserContextService : IUserContextService
    {
        /// <summary>
        /// This is fetched again on every access, not kept between properties.
        /// </summary>
        private static EkRequestInformation RequestInformation
        {
            get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); }
        }

        private UserData CurrentUser
        {
            // The user record is requested only when the request's user ID is positive; otherwise
            // the names read as empty.
            get { return this.IsLoggedIn ? UserContext.GetCurrentUser() : null; }
        }

        public string DisplayName
        {
            get { var user = this.CurrentUser; return user == null ? string.Empty : user.DisplayName; }
        }

        public string FirstName
        {
            get { var user = this.CurrentUser; return user == null ? string.Empty : user.FirstName; }
        }

        public bool IsCmsUser
        {
            // A CMS user is a signed-in user whose membership flag is zero.
            get { return this.IsLoggedIn && !this.IsMembershipUser; }
        }

        public bool IsLoggedIn
        {
            // A user ID of 0 or below means no one is signed in.
            get { return RequestInformation.UserId > 0; }
        }

        public bool IsMembershipUser
        {
            get { return RequestInformation.IsMembershipUser != 0; }
        }

        public string LastName
        {
            get { var user = this.CurrentUser; return user == null ? string.Empty : user.LastName; }
        }

        public long UserId
        {
            get { return RequestInformation.UserId; }
        }
    }
}
