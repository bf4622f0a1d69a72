using Microsoft.Practices.EnterpriseLibrary.Validation;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Defines methods for validating passwords
    /// and determining password rules that apply
    /// (e.g., password expiration and password history).
    /// </summary>
    public interface IPasswordValidation
    {
        /// <summary>
        /// Password rules for members
        /// </summary>
        string GetRegexForMember();

        /// <summary>
        /// Validate a password (member)
        /// </summary>
        ValidationResults ValidateForMember(string password);

        /// <summary>
        /// Password rules for authors
        /// </summary>
        string GetRegexForAuthor();

        /// <summary>
        /// Validate a password (author)
        /// </summary>
        ValidationResults ValidateForAuthor(string password);

        /// <summary>
        /// Password rules for commerce admins
        /// </summary>
        string GetRegexForCommerceAdmin();

        /// <summary>
        /// Validate a password (commerce admin)
        /// </summary>
        ValidationResults ValidateForCommerceAdmin(string password);

        /// <summary>
        /// Password rules for admins
        /// </summary>
        string GetRegexForAdmin();

        /// <summary>
        /// Validate a password (admin)
        /// </summary>
        ValidationResults ValidateForAdmin(string password);

        /// <summary>
        /// Determines if passwords expire
        /// </summary>
        bool PasswordExpirationEnabled();

        /// <summary>
        /// Determines if a given user needs to change
        /// their password because it has expired.
        /// </summary>
        bool RequiresPasswordExpiration(long userId);

        /// <summary>
        /// Determines if a given user needs to change
        /// their password on first logon.
        /// 
        /// Note:  If userType is member, admin, or author, then
        /// this method will return false (do not enforce this rule).
        /// </summary>
        bool UserMustChangePasswordAtFirstLogon(EkEnumeration.UserTypes userType);

        /// <summary>
        /// Determine if the given password passes the password history check,
        /// i.e. the password has not been used by this user in (x) system settings
        /// days.
        /// </summary>
        bool ValidatePasswordHistory(long userId);

    } // End Public Interface

} // End Namespace
