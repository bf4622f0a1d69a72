/*
 * Passes every password question straight to PasswordValidationProviderManager.Provider and
 * returns its answer unchanged, holding no state of its own. Each of four user roles (member,
 * author, commerce admin, admin) has a pair of methods: one returns the regular expression for
 * that role and the other checks a password and returns ValidationResults. The remaining methods
 * ask the same provider whether password expiration is on, whether a given user id needs it,
 * whether a user type must change password at first logon, and about a user's password history.
 * Every call reads the static Provider property anew, so the answer comes from whatever provider
 * it returns at that moment.
 */
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Commerce.PasswordValidation.Provider;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce.PasswordValidation
{
    /// <summary>
    /// Entry point for password validation to check whether a password conforms to a chosen password strength:
    /// strong alphanumeric, strong only, medium alphanumeric, medium only, weak alphanumeric, weak only, and none.
    /// </summary>
    public class PasswordValidationManager : IPasswordValidation
    {
        public PasswordValidationManager()
        {
        }

        public string GetRegexForMember()
        {
            return PasswordValidationProviderManager.Provider.GetRegexForMember();
        }

        public ValidationResults ValidateForMember(string password)
        {
            return PasswordValidationProviderManager.Provider.ValidateForMember(password);
        }

        public string GetRegexForAuthor()
        {
            return PasswordValidationProviderManager.Provider.GetRegexForAuthor();
        }

        public ValidationResults ValidateForAuthor(string password)
        {
            return PasswordValidationProviderManager.Provider.ValidateForAuthor(password);
        }

        public string GetRegexForCommerceAdmin()
        {
            return PasswordValidationProviderManager.Provider.GetRegexForCommerceAdmin();
        }

        public ValidationResults ValidateForCommerceAdmin(string password)
        {
            return PasswordValidationProviderManager.Provider.ValidateForCommerceAdmin(password);
        }

        public string GetRegexForAdmin()
        {
            return PasswordValidationProviderManager.Provider.GetRegexForAdmin();
        }

        public ValidationResults ValidateForAdmin(string password)
        {
            return PasswordValidationProviderManager.Provider.ValidateForAdmin(password);
        }

        public bool PasswordExpirationEnabled()
        {
            return PasswordValidationProviderManager.Provider.PasswordExpirationEnabled();
        }

        /// <summary>
        /// Keyed by user id; whether the user's password needs expiring is decided entirely by the
        /// provider.
        /// </summary>
        public bool RequiresPasswordExpiration(long userId)
        {
            return PasswordValidationProviderManager.Provider.RequiresPasswordExpiration(userId);
        }

        /// <summary>
        /// Decided per user type, not per individual user.
        /// </summary>
        public bool UserMustChangePasswordAtFirstLogon(EkEnumeration.UserTypes userType)
        {
            return PasswordValidationProviderManager.Provider.UserMustChangePasswordAtFirstLogon(userType);
        }

        public bool ValidatePasswordHistory(long userId)
        {
            return PasswordValidationProviderManager.Provider.ValidatePasswordHistory(userId);
        }
    }
}
