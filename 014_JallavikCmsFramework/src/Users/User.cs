using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.User;
using Jallavik.Cms.User;
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace Jallavik.Cms.Framework.Users
{
    /// <summary>
    /// This class is used for managing user accounts 
    /// </summary>
    /// <example>
    /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/User.cs" region="ManageUser" lang="cs" />
    /// </example>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Obsolete("Use Jallavik.Cms.Framework.Users.UserManager")]
    public class User : CmsApi<User> 
    {
        IUser _userService;

        /// <summary>
        /// Constructor that sets the account to the currently logged in user's context.
        /// </summary>    
        public User() 
        {
        }

        /// <summary>
        /// Constructor allows account to be configured.
        /// </summary>    
        public User(ApiAccessMode mode) : base(mode)
        {
            
        }

        /// <summary>
        /// Gets or sets the service object.
        /// </summary>
        protected IUser UserService
        {
            get
            {
                return _userService ?? (_userService = ObjectFactory.GetUser(RequestInformation));
            }
        }

        /// <summary>
        /// Adds a user via the Jallavik API.
        /// </summary>
        /// <param name="userData">The user to be added.</param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/User.cs" region="AddUser" lang="cs" />
        /// </example>
        public void Add(UserData userData)
        {
            try
            {
                UserService.Add(userData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Updates a user via the Jallavik API.
        /// </summary>
        /// <param name="userData">The user data to be saved.</param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/User.cs" region="UpdateUser" lang="cs" />
        /// </example>
        public void Update(UserData userData)
        {
            try
            {
                UserService.Update(userData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes a user
        /// </summary>
        /// <param name="id">The user id.</param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/User.cs" region="DeleteUserByID" lang="cs" />
        /// </example>
        public void Delete(long id)
        {
            try
            {
                UserService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a user's data
        /// </summary>
        /// <param name="id">The user id.</param>
        /// <returns>The User object matching the ID.</returns>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/User.cs" region="GetUserByID" lang="cs" />
        /// </example>
        public UserData GetItem(long id)
        {
            try
            {
                return UserService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a user's data
        /// </summary>
        /// <param name="authenticationTypeId">The user's authentication type id.</param>
        /// <param name="authenticationUserId">The user's authentication user id.</param>
        /// <returns>The User object matching the ID.</returns>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/User.cs" region="GetUserByAuthInfo" lang="cs" />
        /// </example>
        public UserData GetItem(long authenticationTypeId, string authenticationUserId)
        {
            try
            {
                return UserService.GetItem(authenticationTypeId, authenticationUserId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Retrieves a list of User objects based on the criteria.
        /// </summary>
        /// <param name="criteria"></param>
        /// <remarks>
        /// In most cases, this method should be used instead of the similarly named method in the Jallavik.Cms.UserAPI class because this method is service-enabled and manages its own
        /// settings.
        /// </remarks>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/User.cs" region="GetUsers" lang="cs" />
        /// </example>
        public List<UserData> GetList(Common.Criteria<UserProperty> criteria)
        {
            try
            {
                return UserService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Login's a user into the CMS system via the API.  This will update the user's session
        /// with the user's information.
        /// </summary>
        /// <param name="userName">The user's username</param>
        /// <param name="password">The user's password</param>
        /// <param name="serverName">The name of the server (ex. "__DefaultError__")</param>
        /// <returns>The logged in user's data</returns>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/User.cs" region="LoginSampleWithErrors" lang="cs" />
        /// </example>
        public UserData Login(string userName, string password, string serverName)
        {
            UserData ed = UserService.Login(userName, password, "");
            RequestInformation.CallerId = ed.Id;
            RequestInformation.LoggedInUsername = ed.Username;
            RequestInformation.UserId = ed.Id;
            RequestInformation.IsMembershipUser = ed.IsMemberShip ? 1 : 0;
            RequestInformation.IsDirty = true;
            return ed;
        }

        /// <summary>
        /// Login's a user into the CMS system via the API.  This will update the user's session
        /// with the user's information.
        /// </summary>
        /// <param name="authenticationTypeId">The user's authentication type id.</param>
        /// <param name="authenticationUserId">The user's authentication user id.</param>
        /// <param name="serverName">The name of the server (ex. "__DefaultError__")</param>
        /// <returns>The logged in user's data</returns>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/User.cs" region="LoginWithAuthInfo" lang="cs" />
        /// </example>
        public UserData Login(long authenticationTypeId, string authenticationUserId, string serverName)
        {
            UserData ed = UserService.Login(authenticationTypeId, authenticationUserId);
            RequestInformation.CallerId = ed.Id;
            RequestInformation.LoggedInUsername = ed.Username;
            RequestInformation.UserId = ed.Id;
            RequestInformation.IsMembershipUser = ed.IsMemberShip ? 1 : 0;
            RequestInformation.IsDirty = true;
            return ed;
        }
    }
}
