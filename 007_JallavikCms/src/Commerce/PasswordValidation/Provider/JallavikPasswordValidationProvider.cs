using System;
using System.Collections.Specialized;
using System.Linq;
using System.Text.RegularExpressions;
using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms.Commerce.PasswordValidation.Provider
{
    /// <summary>
    /// The password rules of the passwordValidationProvider section (its default provider name):
    /// a regular expression for each kind of user (attributes memberRegex, authorRegex,
    /// commerceAdminRegex and adminRegex, with a message attribute of the same name ending in
    /// "Message"), whether passwords expire (passwordExpiration: after the request's
    /// PasswordExpireDays without a change), whether the password history is checked
    /// (passwordHistory) and which user types change their password at their first logon
    /// (changeAtFirstLogon, a comma-separated list of UserTypes names).
    /// </summary>
    public class JallavikPasswordValidationProvider : PasswordValidationProvider
    {
        private const string DefaultRegex = "^.{8,}$";
        private NameValueCollection _config = new NameValueCollection();

        public override void Initialize(string name, NameValueCollection config)
        {
            base.Initialize(name, config);
            _config = new NameValueCollection(config);
        }

        public override string GetRegexForMember() { return Regex("memberRegex"); }

        public override ValidationResults ValidateForMember(string password) { return Validate(password, "memberRegex"); }

        public override string GetRegexForAuthor() { return Regex("authorRegex"); }

        public override ValidationResults ValidateForAuthor(string password) { return Validate(password, "authorRegex"); }

        public override string GetRegexForCommerceAdmin() { return Regex("commerceAdminRegex"); }

        public override ValidationResults ValidateForCommerceAdmin(string password) { return Validate(password, "commerceAdminRegex"); }

        public override string GetRegexForAdmin() { return Regex("adminRegex"); }

        public override ValidationResults ValidateForAdmin(string password) { return Validate(password, "adminRegex"); }

        public override bool PasswordExpirationEnabled()
        {
            return Flag("passwordExpiration");
        }

        /// <summary>
        /// True when passwords expire and the user has set no password within the request's
        /// PasswordExpireDays.
        /// </summary>
        public override bool RequiresPasswordExpiration(long userId)
        {
            if (!PasswordExpirationEnabled() || RequestInformation.PasswordExpireDays <= 0)
            {
                return false;
            }
            return new PasswordHistory(RequestInformation).GetRecentPasswordsByDay(userId, RequestInformation.PasswordExpireDays).Count == 0;
        }

        public override bool UserMustChangePasswordAtFirstLogon(EkEnumeration.UserTypes userType)
        {
            string types = _config["changeAtFirstLogon"] ?? string.Empty;
            EkEnumeration.UserTypes listed;
            return types.Split(',').Any(type => Enum.TryParse(type.Trim(), true, out listed) && listed == userType);
        }

        public override bool ValidatePasswordHistory(long userId)
        {
            return Flag("passwordHistory");
        }

        private string Regex(string key)
        {
            string pattern = _config[key];
            return string.IsNullOrEmpty(pattern) ? DefaultRegex : pattern;
        }

        /// <summary>A password the rule's expression does not match gives one failed result.</summary>
        private ValidationResults Validate(string password, string key)
        {
            ValidationResults results = new ValidationResults();
            if (!System.Text.RegularExpressions.Regex.IsMatch(password ?? string.Empty, Regex(key)))
            {
                string message = _config[key + "Message"];
                results.AddResult(new ValidationResult(string.IsNullOrEmpty(message) ? "The password does not meet the password rules." : message, password, "Password", key, null));
            }
            return results;
        }

        private bool Flag(string key)
        {
            bool value;
            return bool.TryParse(_config[key], out value) && value;
        }
    }
}
