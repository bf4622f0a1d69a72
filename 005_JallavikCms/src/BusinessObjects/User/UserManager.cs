using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using Jallavik.Cms.Common;
using Jallavik.Cms.User;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms.BusinessObjects.User
{
    /// <summary>
    /// The in-process user business object (IUser) that ObjectFactory.GetUser hands out: users are
    /// read through UserDal, written, locked, activated and logged in through 028's EkUser, and the
    /// logged-in answers come from the request information (the user id and membership flag).
    /// </summary>
    public class UserManager : CmsBusinessObject, IUser
    {
        public UserManager() { }

        public UserManager(EkRequestInformation requestInformation) : base(requestInformation) { }

        private UserDal Dal { get { return new UserDal(RequestInformation); } }

        public UserData Add(UserData userData)
        {
            if (userData.IsMemberShip)
            {
                User.Add(ref userData, (long)EkEnumeration.UserTypes.MembershipUser);
            }
            else
            {
                User.Add(ref userData);
            }
            return userData;
        }

        public UserData Update(UserData userData)
        {
            User.Update(ref userData);
            return userData;
        }

        public void Delete(long id) { User.Delete(id); }

        public void LockUser(long id) { User.LockUserAccount(id); }

        public void UnlockUser(long id) { User.UnLockUserAccount(id); }

        public void AssignTaxonomy(long userId, long categoryId)
        {
            ObjectFactory.GetTaxonomyItemManager(RequestInformation).Add(new TaxonomyItemData { TaxonomyId = categoryId, ItemId = userId, ItemType = EkEnumeration.TaxonomyItemType.User });
        }

        public void RemoveTaxonomy(long userId, long categoryId)
        {
            ObjectFactory.GetTaxonomyItemManager(RequestInformation).Delete(categoryId, userId, EkEnumeration.TaxonomyItemType.User);
        }

        public UserData GetItem(long id) { return GetItem(id, false, false); }

        public UserData GetItem(long id, bool includeCustomProperties) { return GetItem(id, includeCustomProperties, false); }

        public UserData GetItem(long id, bool includeCustomProperties, bool IncludeNonVerifiedUsers)
        {
            return Dal.GetItem(id, includeCustomProperties, IncludeNonVerifiedUsers);
        }

        public UserData GetItem(long authenticationTypeId, string authenticationUserId)
        {
            var criteria = new UserCriteria();
            criteria.AddFilter(UserProperty.AuthenticationTypeId, CriteriaFilterOperator.EqualTo, authenticationTypeId);
            criteria.AddFilter(UserProperty.AuthenticationUserId, CriteriaFilterOperator.EqualTo, authenticationUserId);
            return First(criteria);
        }

        public List<UserData> GetList(Criteria<UserProperty> criteria) { return Dal.GetList(criteria); }

        public List<UserData> GetList(UserTaxonomyCriteria criteria) { return Dal.GetList(criteria); }

        public List<UserData> GetListRef(ref UserCriteria criteria) { return Dal.GetList(criteria); }

        /// <summary>
        /// Logs in the user that an outside authentication (type and user id) names, without a
        /// password, as 004's UserAPI logs in a user that was authenticated another way.
        /// </summary>
        public UserData Login(long authenticationTypeId, string authenticationUserId)
        {
            UserData user = GetItem(authenticationTypeId, authenticationUserId);
            return user == null ? null : LoggedIn(User.logIn(user.Username, "", RequestInformation.HostUrl, "", "", false, EkEnumeration.AutoAddUserTypes.None, true), user.Username);
        }

        public UserData Login(string userName, string password, string domainName = "")
        {
            return LoggedIn(User.logInUser(userName, password, RequestInformation.HostUrl, domainName), userName);
        }

        /// <summary>
        /// The request goes on as the user that logged in, who gets the site's authentication cookie
        /// (as 004's UserAPI and membership provider do); an empty login result is no login.
        /// </summary>
        private UserData LoggedIn(Hashtable logon, string userName)
        {
            if (logon == null || logon.Count == 0)
            {
                return null;
            }
            UserData user = User.ConvertHashTableToUserData(logon, userName);
            RequestInformation.IsDirty = true;
            RequestInformation.CallerId = user.Id;
            RequestInformation.UserId = user.Id;
            RequestInformation.LoggedInUsername = user.Username;
            User.SetAuthenticationCookie(user);
            return user;
        }

        public void Logout()
        {
            if (RequestInformation.UserId > 0)
            {
                User.clearUserUniqueIdentification(RequestInformation.UserId);
            }
            User.DeleteCookie();
            RequestInformation.UserId = 0;
            RequestInformation.CallerId = 0;
            RequestInformation.LoggedInUsername = string.Empty;
        }

        public string Authenticate(string userName, string password) { return Authenticate(userName, password, string.Empty); }

        public string Authenticate(string userName, string password, string domain)
        {
            UserData user = User.ValidateUser(userName, password, domain);
            return user != null && user.Id > 0 ? user.AuthenticationToken : string.Empty;
        }

        /// <summary>The user whose authentication token it is, while the token has not expired.</summary>
        public UserData GetItemByToken(string authenticationToken)
        {
            var criteria = new UserCriteria();
            criteria.AddFilter((UserProperty)UserDal.UserAuthenticationTokenProperty, CriteriaFilterOperator.EqualTo, authenticationToken);
            criteria.AddFilter(UserProperty.AuthenticationTokenExpires, CriteriaFilterOperator.GreaterThan, DateTime.UtcNow);
            return First(criteria);
        }

        private UserData First(UserCriteria criteria)
        {
            List<UserData> users = Dal.GetList(criteria);
            return users != null && users.Count > 0 ? users[0] : null;
        }

        public Jallavik.Cms.Common.TimeZoneInfo GetUserTimeZone(long userId)
        {
            return new Jallavik.Cms.DataIO.EkUserRW(RequestInformation).GetUserTimeZone(userId);
        }

        public bool IsUserCommerceAdmin(long userId) { return User.IsUserIdCommerceAdmin(userId); }

        /// <summary>The database's own rule (cms_CanViewActivityList), which UserDal's lists follow.</summary>
        public bool CanViewUsersProfile(long userId, long viewerId)
        {
            if (userId == viewerId)
            {
                return true;
            }
            using (var connection = new SqlConnection(RequestInformation.ConnectionString))
            using (var command = new SqlCommand("SELECT dbo.cms_CanViewActivityList(@userId, @viewerId)", connection))
            {
                command.Parameters.Add("@userId", System.Data.SqlDbType.BigInt).Value = userId;
                command.Parameters.Add("@viewerId", System.Data.SqlDbType.BigInt).Value = viewerId;
                connection.Open();
                return EkFunctions.ReadDbLong(command.ExecuteScalar()) == 1;
            }
        }

        /// <summary>The user custom properties (as the request's user holds them).</summary>
        public CustomAttributeList GetCustomPropertyList()
        {
            var list = new CustomAttributeList();
            foreach (CustomAttribute attribute in User.GetUserCustomProperties(RequestInformation.UserId) ?? new CustomAttribute[0])
            {
                list.Add(attribute);
            }
            return list;
        }

        public string ResetPassword(string userName, long messageId = 0)
        {
            return User.ResetMembershipUserPassword(userName, messageId);
        }

        /// <summary>Sets the new password once the old one is the user's own.</summary>
        public void ResetPassword(string userName, string oldPassword, string newPassword)
        {
            UserData validated = User.ValidateUser(userName, oldPassword, string.Empty);
            if (validated == null || validated.Id <= 0)
            {
                throw new CmsException(GetMessage("com: user does not have permission"));
            }
            UserData user = GetItem(validated.Id);
            user.Password = newPassword;
            User.Update(ref user);
        }

        private const string PasswordCharacters = "ABCDEFGHJKLMNPQRSTUVWXYZabcdefghijkmnopqrstuvwxyz23456789";

        /// <summary>
        /// Ten random characters with at least one upper-case letter, one lower-case letter and one
        /// digit.
        /// </summary>
        public string GetRandomPasswordforDefaultRegex()
        {
            var bytes = new byte[10];
            using (var random = new RNGCryptoServiceProvider())
            {
                while (true)
                {
                    random.GetBytes(bytes);
                    var password = new StringBuilder();
                    foreach (byte b in bytes)
                    {
                        password.Append(PasswordCharacters[b % PasswordCharacters.Length]);
                    }
                    string text = password.ToString();
                    if (Regex.IsMatch(text, "[A-Z]") && Regex.IsMatch(text, "[a-z]") && Regex.IsMatch(text, "[0-9]"))
                    {
                        return text;
                    }
                }
            }
        }

        /// <summary>
        /// The password against the site settings' password expression (no expression: any
        /// password), with the settings' error message.
        /// </summary>
        public ValidationResults ValidatePassword(string password)
        {
            var results = new ValidationResults();
            SettingsData settings = Site.GetSiteSettings(-1, false);
            PasswordRegexSettingsData rule = settings == null ? null : settings.PasswordRegexSettings;
            if (rule != null && !string.IsNullOrEmpty(rule.PasswordRegex) && !Regex.IsMatch(password ?? string.Empty, rule.PasswordRegex))
            {
                results.AddResult(new ValidationResult(rule.PasswordRegexErrorMsg, password, "Password", null, null));
            }
            return results;
        }

        public void ActivateUserAccount(string userName, string accountId) { User.ActivateUserAccount(userName, accountId); }

        public void ActivateUserAccount(long userId) { User.ActivateUserAccount(userId); }

        public void ActivateUserAccounts(List<long> userIds) { User.ActivateUserAccounts(string.Join(",", userIds)); }

        /// <summary>A user is logged in when the request carries a user id.</summary>
        public bool IsLoggedIn { get { return RequestInformation.UserId > 0; } }

        /// <summary>A logged-in author (not a membership user).</summary>
        public bool IsCmsUser { get { return IsLoggedIn && RequestInformation.IsMembershipUser == 0; } }

        public bool IsMembershipUser { get { return IsLoggedIn && RequestInformation.IsMembershipUser != 0; } }

        /// <summary>Logged in, as the database's login state for the request's user confirms.</summary>
        public bool IsCmsLoggedIn { get { return IsLoggedIn && Content.IsAllowed(0, 0, "users", "IsLoggedIn", 0); } }
    }
}
