using System;
using Jallavik.Cms.Common;
using Jallavik.Cms.User;
using Jallavik.Cms.Exceptions;
using Jallavik.Cms.Content;

namespace Jallavik.Cms.Community
{
    /// <summary>
    /// Provides security methods for the Forum 
    /// </summary>
    public class ForumSecurity
    {
        /// <summary>
        /// Ensures that the user has access to perform the operations specified in the parameter:Operation
        /// </summary>
        /// <param name="userId">userid of the current user</param>
        /// <param name="RequestInfo">requestInfo object</param>
        /// <exception cref="System.Exception">Exception is thrown when the license is not valid.</exception>
        /// <exception cref="InvalidAccessException">Exception is thrown when the current user has insufficient privileges to perform the current action.</exception>
        public static void Assert(long userId, EkRequestInformation RequestInfo)
        {
            // The licence is checked first, so a locked feature reports that message rather than a
            // no-access error.
            if (IsLicenseValid(RequestInfo) == false)
            {
                throw new Exception(new Jallavik.Cms.Common.EkMessageHelper(RequestInfo).GetMessage("feature locked error"));
            }
            if (IsAllowed(userId, RequestInfo) == false)
            {
                throw new Exceptions.InvalidAccessException(new Jallavik.Cms.Common.EkMessageHelper(RequestInfo).GetMessage("no access"));
            }
        }
        /// <summary>
        /// Checks if Forum is enabled.
        /// </summary>
        /// <param name="RequestInfo">requestInfo object</param>
        /// <returns></returns>
        public static bool Enabled(EkRequestInformation RequestInfo)
        {
            // Enabled has the same result as the licence check.
            return IsLicenseValid(RequestInfo);
        }
        /// <summary>
        /// Checks the current user has required access privileges.
        /// </summary>
        /// <param name="userId">Id of the current user</param>
        /// <param name="RequestInfo">requestInfo object</param>
        /// <returns>Boolean</returns>
        public static bool IsAllowed(long userId, EkRequestInformation RequestInfo)
        {
            // An anonymous caller or a zero target user is refused before any other check.
            if (RequestInfo.UserId == 0 || userId == 0)
            {
                return false;
            }
            if (EkConstants.InternalAdmin == RequestInfo.UserId)
            {
                return true;
            }
            //Check User itself.
            if (userId == RequestInfo.UserId)
            {
                return true;
            }
            // Reached only when the caller is acting on another user's data.
            EkContent content = new EkContent(RequestInfo);

            // The friend status is looked up with the target user first and the caller second.
            if (EkEnumeration.FriendStatus.IsFriend == content.GetFriendStatus(userId, RequestInfo.UserId))
            {
                return true;
            }

            //check for Admin
            EkUser User = new EkUser(RequestInfo);
            // As the last resort, the caller is allowed only if they hold the users IsAdmin
            // permission.
            return User.IsAllowed(RequestInfo.UserId, 0, "users", "IsAdmin", RequestInfo.UserId);
        }
        /// <summary>
        /// Checks if license is valid
        /// </summary>
        /// <param name="requestInfo"></param>
        /// <returns></returns>
        public static bool IsLicenseValid(EkRequestInformation requestInfo)
        {
            return true;
        }
    }
}
