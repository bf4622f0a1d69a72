/*
 * Abstract base for password validation providers. Subclasses supply one regex getter and one
 * validator for each of member, author, commerce admin and admin. They also supply checks for
 * password expiry, a forced change at first logon and password history.
 */
using Jallavik.Cms.Common;
using System.Configuration.Provider;

namespace Jallavik.Cms.Commerce.PasswordValidation.Provider
{
    public abstract class PasswordValidationProvider : ProviderBase, IPasswordValidation
    {

        /// <summary>
        /// This field caches the request information from the first access. The managers create
        /// each provider once, in a static constructor, so later calls keep using that first
        /// context rather than the current request's.
        /// </summary>
        private EkRequestInformation _requestInformation;

        protected EkRequestInformation RequestInformation
        {
            get
            {
                if (_requestInformation == null)
                {
                    _requestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                }
                return _requestInformation;
            }
        }

        public abstract string GetRegexForMember();
        public abstract Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults ValidateForMember(string password);

        public abstract string GetRegexForAuthor();
        public abstract Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults ValidateForAuthor(string password);

        public abstract string GetRegexForCommerceAdmin();
        public abstract Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults ValidateForCommerceAdmin(string password);

        public abstract string GetRegexForAdmin();
        public abstract Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults ValidateForAdmin(string password);

        public abstract bool PasswordExpirationEnabled();

        public abstract bool RequiresPasswordExpiration(long userId);

        public abstract bool UserMustChangePasswordAtFirstLogon(EkEnumeration.UserTypes userType);

        public abstract bool ValidatePasswordHistory(long userId);

    }
}
