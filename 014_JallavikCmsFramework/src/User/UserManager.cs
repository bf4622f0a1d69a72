using Jallavik.Cms;
using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.User;

namespace Jallavik.Cms.Framework.User
{
    /// <summary>
    /// This class is used for managing user accounts 
    /// </summary>
    /// <example>
    /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="ManageUser" lang="cs" />
    /// </example>
    public class UserManager : CmsApi<UserManager> 
    {
        IUser _userService;

        /// <summary>
        /// Constructor that sets the account to the currently logged in user's context.
        /// </summary>    
        public UserManager() 
        {
        }

        /// <summary>
        /// Constructor allows account to be configured.
        /// </summary>    
        public UserManager(ApiAccessMode mode) : base(mode)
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
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="AddUser" lang="cs" />
        /// </example>
        public UserData Add(UserData userData)
        {
            try
            {
                return UserService.Add(userData);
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
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="UpdateUser" lang="cs" />
        /// </example>
        public UserData Update(UserData userData)
        {
            try
            {
                return UserService.Update(userData);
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
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="DeleteUserByID" lang="cs" />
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
        /// Locks a user account.
        /// </summary>
        /// <param name="userId">The user id to lock.</param>
        /// <example> 
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="Lock/UnlockUserAccount" lang="cs" />
        /// </example>
        public void LockUser(long userId)
        {
            try
            {
                UserService.LockUser(userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Unlocks a user account. Once locked, a user can not login regardless on whether you can unlock them.
        /// </summary>
        /// <param name="userId">The user id to unlock.</param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="Lock/UnlockUserAccount" lang="cs" />
        /// </example>
        public void UnlockUser(long userId)
        {
            try
            {
                UserService.UnlockUser(userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Assigns a taxonomy to a user.
        /// </summary>
        /// <param name="userId">The user id.</param>
        /// <param name="categoryId">The taxonomy id.</param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="AssignTaxonomy" lang="cs" />
        /// </example>
        public void AssignTaxonomy(long userId, long categoryId)
        {
            try
            {
                UserService.AssignTaxonomy(userId, categoryId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Removes a taxonomy from a user.
        /// </summary>
        /// <param name="userId">The user id.</param>
        /// <param name="categoryId">The taxonomy id.</param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="RemoveTaxonomy" lang="cs" />
        /// </example>
        public void RemoveTaxonomy(long userId, long categoryId)
        {
            try
            {
                UserService.RemoveTaxonomy(userId, categoryId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Utilizing the user ID and account ID to set a user account active.
        /// </summary>
        /// <param name="userName">The user name.</param>
        /// <param name="accountId">The account id.</param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="ActivateUser" lang="cs" />
        /// </example>
        public void ActivateUserAccount(string userName, string accountId)
        {
            try
            {
                UserService.ActivateUserAccount(userName, accountId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Activates a user.
        /// </summary>
        /// <param name="userId">The user id.</param>
        public void ActivateUserAccount(long userId)
        {
            try
            {
                UserService.ActivateUserAccount(userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Activate's multiple users.
        /// </summary>
        /// <param name="userIds">List of user IDs to activate.</param>
        public void ActivateUserAccounts(List<long> userIds)
        {
            try
            {
                UserService.ActivateUserAccounts(userIds);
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
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="GetUserByID" lang="cs" />
        /// </example>
        public UserData GetItem(long id)
        {
            try
            {
                return GetItem(id, false);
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
        /// <param name="id">The user id</param>
        /// <param name="includeCustomProperties">Determines whether or not to include custom property information.</param>
        /// <returns>The User object matching the ID.</returns>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="GetUserCustomPropsByID" lang="cs" />
        /// </example>
        public UserData GetItem(long id, bool includeCustomProperties)
        {
            try
            {
                return GetItem(id, includeCustomProperties, false);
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
        /// <param name="id">The user id</param>
        /// <param name="includeCustomProperties">Determines whether or not to include custom property information.</param>
        /// <param name="IncludeNonVerifiedUsers">Determines whether or not to include unverified user membership accounts.</param>
        /// <returns>The User object matching the ID.</returns>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="GetUserByID" lang="cs" />
        /// </example>
        public UserData GetItem(long id, bool includeCustomProperties, bool IncludeNonVerifiedUsers)
        {
            try
            {
                return UserService.GetItem(id, includeCustomProperties, IncludeNonVerifiedUsers);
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
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="GetUserByAuthInfo" lang="cs" />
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
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="GetUsers" lang="cs" />
        /// </example>
        public List<UserData> GetList(UserCriteria criteria)
        {
            try
            {
                return UserService.GetList((Criteria<UserProperty>)criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a list of users based on a custom property.
        /// </summary>
        /// <param name="criteria"></param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="GetUserCustomPropsCriteria" lang="cs" />
        /// </example>
        public List<UserData> GetList(UserCustomPropertyCriteria criteria)
        {
            try
            {
                return UserService.GetList((Criteria<UserProperty>)criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a list of users based on their category assignments
        /// </summary>
        /// <param name="criteria"></param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="GetUserTaxonomyCriteriaWithUserCustomPropertyData" lang="cs" />
        /// </example>
        public List<UserData> GetList(UserTaxonomyCriteria criteria)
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
        /// Determines if the viewer can see the user profile based on existing viewing permission settings.
        /// </summary>
        /// <param name="userId"></param>
        /// <param name="viewerId"></param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="CanViewUserProfile" lang="cs" />
        /// </example>
        public bool CanViewUsersProfile(long userId, long viewerId)
        {
            try
            {
                return UserService.CanViewUsersProfile(userId, viewerId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets the list of custom properties defined for the user object.
        /// </summary>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="GetUserCustomPropertyList" lang="cs" />
        /// </example>
        public CustomAttributeList GetCustomPropertyList()
        {
            try
            {
                return UserService.GetCustomPropertyList();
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
        /// <param name="userName">The user's username.</param>
        /// <param name="password">The user's password.</param>
        /// <param name="domain">For windows User IDs only. This is the computer or network domain to which the user account belongs.</param>
        /// <returns>The logged in user's data.</returns>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="UserLogin" lang="cs" />
        /// </example>
        public UserData Login(string userName, string password, string domain = "")
        {
            UserData ed = UserService.Login(userName, password, domain);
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
        /// <returns>The logged in user's data</returns>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="Login" lang="cs" />
        /// </example>
        public UserData Login(long authenticationTypeId, string authenticationUserId)
        {
            UserData ed = UserService.Login(authenticationTypeId, authenticationUserId);
            RequestInformation.CallerId = ed.Id;
            RequestInformation.LoggedInUsername = ed.Username;
            RequestInformation.UserId = ed.Id;
            RequestInformation.IsMembershipUser = ed.IsMemberShip ? 1 : 0;
            RequestInformation.IsDirty = true;
            return ed;
        }

        /// <summary>
        /// This method logs out a user
        /// </summary>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="Logout" lang="cs" />
        /// </example>
        public void Logout()
        {
            try
            {
                UserService.Logout();
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Authenticates the user. Returns CMS authentication, if valid, to use when logging in with Login method.
        /// </summary>
        /// <param name="userName">User name.</param>
        /// <param name="password">Password.</param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="AuthenticateUser1" lang="cs" />
        /// </example>
        public string Authenticate(string userName, string password)
        {
            try
            {
                return UserService.Authenticate(userName, password);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Authenticates the user before logging the user in. Returns CMS authentication, if valid, to use in Login.
        /// </summary>
        /// <param name="userName">User name.</param>
        /// <param name="password">Password.</param>
        /// <param name="domain">Domain or directory of user</param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="AuthenticateUser2" lang="cs" />
        /// </example>
        public string Authenticate(string userName, string password, string domain)
        {
            try
            {
                return UserService.Authenticate(userName, password, domain);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Sends a reset password email to the user
        /// </summary>
        /// <param name="userName">The user name.</param>
        /// <param name="messageId">Optional (use 0 if none): Determines which message to send to the end user.</param>        
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="ResetPassword1" lang="cs" />
        /// </example>
        public string ResetPassword(string userName, long messageId = 0)
        {
            try
            {
                return UserService.ResetPassword(userName, messageId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Resets a password
        /// </summary>
        /// <param name="userName">The user name.</param>
        /// <param name="oldPassword">The old password.</param>
        /// <param name="newPassword">The new password.</param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="ResetPassword2" lang="cs" />
        /// </example>
        public void ResetPassword(string userName, string oldPassword, string newPassword)
        {
            try
            {
                UserService.ResetPassword(userName, oldPassword, newPassword);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Validates a password against a password rule.
        /// </summary>
        /// <param name="password"></param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="ValidatePassword" lang="cs" />
        /// </example>
        public ValidationResults ValidatePassword(string password)
        {
            try
            {
                return UserService.ValidatePassword(password);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Generates a random password based on the CMS Default Random Password Expression in Settings > Configuration.
        /// </summary> 
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserManager.cs" region="GetRandomPassword" lang="cs" />
        /// </example>
        public string GetRandomPasswordforDefaultRegex()
        {
            try
            {
                return UserService.GetRandomPasswordforDefaultRegex();
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
} 
