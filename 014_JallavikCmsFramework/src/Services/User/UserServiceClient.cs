using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;
using static Jallavik.Cms.ObjectFactory;
using Jallavik.Cms.User;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Framework.Services.User
{
    /// <summary>
    /// Provides API for creating and managing CMS users.
    /// </summary>
    public class UserServiceClient : ServiceClient<IUser>, IUser
    {
        /// <summary>
        /// Unity builds the client through this parameterless constructor, so the proxy calls
        /// UserService.svc without an explicit authentication token.
        /// </summary>
        [InjectionConstructor]
        public UserServiceClient()
            : base( "UserService.svc" )
        {
        }

        /// <summary>
        /// Use this overload to make calls under a specific authentication token instead of the one
        /// the base class would otherwise use.
        /// </summary>
        public UserServiceClient(string authenticationToken)
            : base("UserService.svc", authenticationToken)
        {
        }

        #region Add

        /// <summary>
        /// Add method receives a UserData object containing authentication information for the new user.
        /// It runs password validation before proceeding to write to the database.
        /// </summary>
        /// <param name="userData">The UserData containing new user information.</param>
        /// <returns>UserData including the newly added information if successful.</returns>
        public UserData Add(UserData userData)
        {
            // Each call opens the service channel on demand and closes it in finally, so the
            // client holds no open connection between calls, even when the call throws.
            try
            {
                // Only the new Id is copied back, so the caller's object keeps its own values and
                // any other fields the service filled in are dropped.
                UserData result = this.ServiceInstance.Add(userData);
                userData.Id = result.Id;

                // The caller's instance is returned, not the service result, so references held
                // before the call stay valid and now carry the new Id.
                return userData;
            }
            finally
            {
                this.CloseService();
            }
        }

        #endregion

        #region Write

        /// <summary>
        /// Update method writes the specified UserData object identified by the Id
        /// property to the database.
        /// </summary>
        /// <param name="userData">A UserData containing user information</param>
        public UserData Update(UserData userData)
        {
            try
            {
                return this.ServiceInstance.Update(userData);
            }
            finally
            {
                this.CloseService();
            }
        }

        #endregion

        #region Delete

        /// <summary>
        /// Delete method deletes the UserData from the database that is specified by the Id parameter.
        /// </summary>
        /// <param name="id">The user identifier.</param>
        public void Delete(long id)
        {
            try
            {
                this.ServiceInstance.Delete(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        #endregion

        #region LockUser

        /// <summary>
        /// LockUser method locks the user account specified by the Id parameter.
        /// </summary>
        /// <param name="id">The user identifier.</param>
        public void LockUser(long id)
        {
            try
            {
                this.ServiceInstance.LockUser(id);
            }
            finally
            {
                this.CloseService();
            }
        }
        #endregion LockUser

        #region UnlockUser

        public void UnlockUser(long id)
        {
            try
            {
                this.ServiceInstance.UnlockUser(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        #endregion UnlockUser

        #region Taxonomy

        /// <summary>
        /// Links the user to a taxonomy category; RemoveTaxonomy below undoes the same pairing.
        /// </summary>
        public void AssignTaxonomy(long userId, long categoryId)
        {
            try
            {
                this.ServiceInstance.AssignTaxonomy(userId, categoryId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void RemoveTaxonomy(long userId, long categoryId)
        {
            try
            {
                this.ServiceInstance.RemoveTaxonomy(userId, categoryId);
            }
            finally
            {
                this.CloseService();
            }
        }

        #endregion Taxonomy

        #region GetItem
        /// <summary>
        /// GetItem method populates a UserData object with property values from the database for a given user identifier.
        /// The object containing user information will include base user information but will not include custom attributes.
        /// </summary>
        /// <param name="id">The identifier of the user for which information is to be queried from the database.</param>
        /// <returns>A UserData object containing only base user information.</returns>
        public UserData GetItem(long id)
        {
            try
            {
                return this.ServiceInstance.GetItem(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// GetItem method populates a UserData object with property values from the database for a given user identifier.
        /// The information returned by this overloaded method is returned dependent upon the value of includeCustomProperties.
        /// </summary>
        /// <param name="id">The identifier of the user for which information is to be queried from the database.</param>
        /// <param name="includeCustomProperties">If TRUE, the returned UserData object include custom attributes for a given user.</param>
        /// <returns>A UserData object containing user information.</returns>
        public UserData GetItem(long id, bool includeCustomProperties)
        {
            try
            {
                return this.ServiceInstance.GetItem(id, includeCustomProperties);
            }
            finally
            {
                this.CloseService();
            }
        }


        /// <summary>
        /// GetItem method populates a UserData object with property values from the database for a given user identifier.
        /// </summary>
        /// <param name="authenticationTypeId">The authenticationTypeId identifier of the user for which information is to be queried from the database.</param>
        /// <param name="authenticationUserId">The identifier of the user for which information is to be queried from the database.</param>
        /// <returns>A UserData object containing user information.</returns>
        public UserData GetItem(long authenticationTypeId, string authenticationUserId)
        {
            try
            {
                return this.ServiceInstance.GetItem(authenticationTypeId, authenticationUserId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// The third flag defaults to false, so callers who omit it get the same call as the
        /// two-argument form with non-verified users excluded.
        /// </summary>
        public UserData GetItem(long id, bool includeCustomProperties, bool IncludeNonVerifiedUsers = false)
        {
            try
            {
                return this.ServiceInstance.GetItem(id, includeCustomProperties, IncludeNonVerifiedUsers);
            }
            finally
            {
                this.CloseService();
            }
        }
        #endregion

        #region List Retrieval

        /// <summary>
        /// GetList method returns a list of users that fit the criteria defined in the UserCriteria object.
        /// </summary>
        /// <param name="criteria">The UserCriteria object extends the base Criteria class and provides additional properties for user list retrieval.</param>
        /// <returns>List of UserData objects</returns>
        public List<UserData> GetList(UserCriteria criteria)
        {
            try
            {
                // The service takes the criteria by ref and may hand back a different instance, so
                // a local copy receives it and the caller's object stays the one they passed.
                UserCriteria tmp = criteria;
                List<UserData> result = this.ServiceInstance.GetListRef( ref tmp );
                // Only TotalRecords is copied back into the caller's paging info; this is how
                // callers learn the total for paging. It assumes PagingInfo is set on both
                // objects.
                criteria.PagingInfo.TotalRecords = tmp.PagingInfo.TotalRecords;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<UserData> GetList(UserTaxonomyCriteria criteria)
        {
            try
            {
                // UserTaxonomyCriteria is passed as a UserCriteria, so the same ref call serves
                // both criteria types.
                UserCriteria tmp = criteria;
                List<UserData> result = this.ServiceInstance.GetListRef(ref tmp);
                criteria.PagingInfo.TotalRecords = tmp.PagingInfo.TotalRecords;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// The interface member is routed to the public GetList, so the caller's criteria object
        /// receives the total rather than being replaced through the ref.
        /// </summary>
        List<UserData> IUser.GetListRef( ref UserCriteria criteria )
        {
            return GetList( criteria );
        }

        /// <summary>
        /// GetList method returns a filtered list of users that fit the criteria defined in the UserCriteria object.
        /// </summary>
        /// <param name="criteria">The UserCriteria object extends the base Criteria class and provides additional properties for user list retrieval.</param>
        /// <returns>List of UserData objects</returns>
        List<UserData> IUser.GetList(Criteria<UserProperty> criteria)
        {
            try
            {
                // A UserCriteria goes through GetList so the caller receives the total; any other
                // criteria is passed to the service as it is.
                UserCriteria userCriteria = criteria as UserCriteria;
                if (userCriteria != null)
                {
                    return this.GetList(userCriteria);
                }
                return this.ServiceInstance.GetList(criteria);

            }
            finally
            {
                // GetList already closes the service in its own finally, so this is a second close
                // for the same call.
                this.CloseService();
            }
        }

        #endregion List Retrieval

        #region Get user custom attributes
        /// <summary>
        /// GetCustomPropertyList method queries for user custom attributes.
        /// </summary>
        /// <returns>A list of user custom attributes.</returns>
        public CustomAttributeList GetCustomPropertyList()
        {
            try
            {
                return this.ServiceInstance.GetCustomPropertyList();
            }
            finally
            {
                this.CloseService();
            }
        }
        #endregion

        #region Login

        /// <summary>
        /// Login method authenticates the user against the database based on the combination of authenticationTypeId and authenticationUserId.
        /// This method attempts to authenticate based on a DLL based authentication.
        /// If authentication is successful, User information is placed into the CMSPrincipal.
        /// </summary>
        /// <param name="authenticationTypeId"></param>
        /// <param name="authenticationUserId"></param>
        /// <returns>UserData - User account information as defined by the authentication system</returns>
        public UserData Login(long authenticationTypeId, string authenticationUserId)
        {
            try
            {
                UserData userData = this.ServiceInstance.Login( authenticationTypeId, authenticationUserId );

                // The authentication cookie is set only when the service returns a positive Id; a
                // zero Id leaves the request anonymous but the data is still returned.
                if (userData.Id > 0)
                {
                    // The cookie also records the site's default currency and default content
                    // language together with the user.
                    ObjectFactory.Get<IRequestInformationManager>().SetAuthenticationCookie(userData, RequestInformation, RequestInformation.CommerceSettings.DefaultCurrencyId, RequestInformation.DefaultContentLanguage);
                }

                return userData;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Login method authenticates the user against the database. This method attempts to authenticate based
        /// on an unencrypted username/password combination.  If authentication is successful, User information is placed into the CMSPrincipal.
        /// </summary>
        /// <param name="userName">The username to check.</param>
        /// <param name="password">The password to check.</param>
        /// <param name="domain">(Optional) The domain to be authenticated with (i.e.  Active Directory)</param>
        /// <returns>UserData - User account information</returns>
        public UserData Login(string userName, string password, string domain = "" )
        {
            try
            {
                UserData userData = this.ServiceInstance.Login(userName, password, domain);

                // Same rule as the other Login: only a positive Id gets the authentication cookie.
                if (userData.Id > 0)
                {
                    ObjectFactory.Get<IRequestInformationManager>().SetAuthenticationCookie(userData, RequestInformation, RequestInformation.CommerceSettings.DefaultCurrencyId, RequestInformation.DefaultContentLanguage);
                }

                return userData;
            }
            finally
            {
                this.CloseService();
            }
        }
        #endregion Login

        #region Logout
        /// <summary>
        /// Logout method clears the user information.  User lookup returns to anonymous.
        /// </summary>
        public void Logout()
        {
            try
            {
                // The user_id cookie is reset to "0" before the remote logout, so the local
                // request turns anonymous even if the service call then throws.
                Cms.BusinessObjects.RequestInformationManager.SetECMCookieValue( "user_id", "0" );
                this.ServiceInstance.Logout();
            }
            finally
            {
                this.CloseService();
            }
        }
        #endregion Logout

        #region Authentication

        /// <summary>
        /// This method authenticates the user against the database.
        /// </summary>
        /// <param name="userName"></param>
        /// <param name="password"></param>
        /// <returns></returns>
        public string Authenticate(string userName, string password)
        {
            try
            {
                return this.ServiceInstance.Authenticate( userName, password);
            }
            finally
            {
                this.CloseService();
            }
        }


        /// <summary>
        /// This method authenticates the user against the database.
        /// </summary>
        /// <param name="userName"></param>
        /// <param name="password"></param>
        /// <param name="domain"></param>
        /// <returns></returns>
        public string Authenticate(string userName, string password, string domain)
        {
            try
            {
                return this.ServiceInstance.Authenticate( userName, password, domain);
            }
            finally
            {
                this.CloseService();
            }
        }

        #endregion Authentication

        #region Password Support

        /// <summary>
        /// This method resets the password based on a random new password.
        /// The method is intended for resetting the password based on a reset by Administrator.
        /// </summary>
        /// <param name="userName">Username whose password is to be reset</param>
        /// <param name="messageId">If an email message is to be sent this is the numeric value of the where to relay, if zero, no email sent.</param>
        /// <returns></returns>
        public string ResetPassword(string userName, long messageId = 0 )
        {
            // A messageId of zero means no email is sent; the new password string is returned to
            // the caller.
            try
            {
                return this.ServiceInstance.ResetPassword( userName, messageId );
            }
            finally
            {
                this.CloseService();
            }
        }


        /// <summary>
        /// ResetPassword method resets user password to the new password specified if
        /// the user's old password was successfully validated.
        /// </summary>
        /// <param name="userName">User Account username for password reset</param>
        /// <param name="oldPassword">The user's old password as a plain text string</param>
        /// <param name="newPassword">The user's new password as a plain text string</param>
        public void ResetPassword(string userName, string oldPassword, string newPassword)
        {
            try
            {
                this.ServiceInstance.ResetPassword( userName, oldPassword, newPassword );
            }
            finally
            {
                this.CloseService();
            }
        }


        /// <summary>
        /// ValidatePassword method validates that the password passed in meets the current password requirements.
        /// It does not verify history.
        /// </summary>
        /// <param name="password">The Password to validate</param>
        /// <returns>ValidationResult - A collection of the validation results for all the current password category validators</returns>
        public ValidationResults ValidatePassword(string password)
        {
            try
            {
                return this.ServiceInstance.ValidatePassword( password );
            }
            finally
            {
                this.CloseService();
            }
        }
        public string GetRandomPasswordforDefaultRegex()
        {
            try
            {
                return this.ServiceInstance.GetRandomPasswordforDefaultRegex();
            }
            finally
            {
                this.CloseService();
            }   
        }

        #endregion Password Support

        #region GetUserTimeZone
        public TimeZoneInfo GetUserTimeZone(long userId)
        {
            try
            {
                return this.ServiceInstance.GetUserTimeZone( userId );
            }
            finally
            {
                this.CloseService();
            }
        }
        #endregion GetUserTimeZone

        #region GetItemByToken

        public UserData GetItemByToken(string authenticationToken)
        {
            try
            {
                return this.ServiceInstance.GetItemByToken( authenticationToken );
            }
            finally
            {
                this.CloseService();
            }
        }
        #endregion GetItemByToken

        #region IsUserCommerceAdmin
        public bool IsUserCommerceAdmin(long userId)
        {
            try
            {
                return this.ServiceInstance.IsUserCommerceAdmin( userId );
            }
            finally
            {
                this.CloseService();
            }        
        }
        #endregion IsUserCommerceAdmin

        #region Checks

        /// <summary>
        /// Each of these check properties makes a separate remote call and closes the channel
        /// afterwards, so repeated reads are not cached.
        /// </summary>
        bool IUser.IsCmsUser
        {
            get 
            {
                try
                {
                    return this.ServiceInstance.IsCmsUser;
                }
                finally
                {
                    this.CloseService();
                }
            }
        }

        bool IUser.IsMembershipUser
        {

            get
            {
                try
                {
                    return this.ServiceInstance.IsMembershipUser;
                }
                finally
                {
                    this.CloseService();
                }
            }
        }

        bool IUser.IsLoggedIn
        {
            get
            {
                try
                {
                    return this.ServiceInstance.IsLoggedIn;
                }
                finally
                {
                    this.CloseService();
                }
            }
        }

        bool IUser.IsCmsLoggedIn
        {
            get
            {
                try
                {
                    return this.ServiceInstance.IsCmsLoggedIn;
                }
                finally
                {
                    this.CloseService();
                }
            }
        }

        #endregion Checks

        #region Community

        public bool CanViewUsersProfile(long userId, long viewerId)
        {
            try
            {
                return this.ServiceInstance.CanViewUsersProfile( userId, viewerId );
            }
            finally
            {
                this.CloseService();
            }
        }

        #endregion Community

        #region ActivateAccount( userName, accountId )

        public void ActivateUserAccount( string userName, string accountId )
        {
            try
            {
                this.ServiceInstance.ActivateUserAccount( userName, accountId );
            }
            finally
            {
                this.CloseService();
            }
        }

        public void ActivateUserAccount( long userId )
        {
            try
            {
                this.ServiceInstance.ActivateUserAccount( userId );
            }
            finally
            {
                this.CloseService();
            }        
        }

        public void ActivateUserAccounts(List<long> userIds)
        {
            try
            {
                this.ServiceInstance.ActivateUserAccounts(userIds);
            }
            finally
            {
                this.CloseService();
            }
        }

        #endregion ActivateAccount( userName, accountId )

        #region ICmsObject

        /// <summary>
        /// Explicit ICmsObject implementation that maps straight to the base class
        /// RequestInformation.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            {
                return RequestInformation;
            }
            set
            {
                RequestInformation = value;
            }
        }

        #endregion ICmsObject
    }
}
