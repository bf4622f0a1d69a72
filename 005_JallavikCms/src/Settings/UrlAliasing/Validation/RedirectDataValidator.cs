/*
 * Checks URL redirects before they are created or updated. validate throws
 * FeatureDisabledException unless redirection is enabled for the redirect's site. On create or
 * update, it rejects a source equal to the target and any source or target under the application
 * path. Reads and deletes pass once the feature check succeeds. Every failure is reported by
 * throwing, so the true return value only means every check passed.
 */
using System;
using System.Linq;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    internal class RedirectDataValidator : CmsBusinessObject, IRedirectDataValidator
    {
        /// <summary>
        /// Private, so the class can only be built with request information, which the base class
        /// exposes as RequestInformation.
        /// </summary>
        private RedirectDataValidator() { }

        /// <summary>
        /// Initializes a new instance of the RedirectDataValidator class
        /// </summary>
        /// <param name="requestInformation">Current request information instance</param>
        public RedirectDataValidator(EkRequestInformation requestInformation)
            : base(requestInformation)
        { }
        
        public bool validate(RedirectData data, EkEnumeration.CRUDMode mode)
        {
            if (!ObjectFactory.GetAliasSettingsManager(this.RequestInformation).Get(data.SiteId).IsURLRedirectEnabled)
            { throw new Exceptions.FeatureDisabledException("URL redirection is not enabled"); }
            switch (mode)
            { 
                case EkEnumeration.CRUDMode.Create: validateCreate(data); break;
                case EkEnumeration.CRUDMode.Read: validateRead(data); break;
                case EkEnumeration.CRUDMode.Update: validateUpdate(data); break;
                case EkEnumeration.CRUDMode.Delete: validateDelete(data); break;
            }
            return true;
        }
        private void validateCreate(RedirectData alias)
        {
            // The comparison ignores leading slashes and case, so "/Home" and "home" count as the
            // same URL.
            if (alias.SourceURL.TrimStart('/').ToLower() == alias.TargetURL.TrimStart('/').ToLower())
            { throw new Exception("Original URL and Target cannot be the same"); }

            // The application path is trimmed of slashes on both ends before the prefix test. For
            // example, "/workarea/" becomes "workarea", which blocks a source of "WorkArea/edit".
            if (alias.SourceURL.TrimStart('/').ToLower().StartsWith(
                this.RequestInformation.ApplicationPath.ToLower().Trim('/')) ||
                alias.TargetURL.TrimStart('/').ToLower().StartsWith(
                this.RequestInformation.ApplicationPath.ToLower().Trim('/')))
            { throw new Exceptions.DataFormatException("Can not redirect to or from the workarea"); }
        }
        private void validateRead(RedirectData alias) {}
        private void validateUpdate(RedirectData alias)
        {
            // Uses the same two rules as create, so changing one method without the other lets
            // updates and creates drift apart.
            if (alias.SourceURL.TrimStart('/').ToLower() == alias.TargetURL.TrimStart('/').ToLower())
            { throw new Exception("Original URL and Target cannot be the same"); }
            if (alias.SourceURL.TrimStart('/').ToLower().StartsWith(
                this.RequestInformation.ApplicationPath.ToLower().Trim('/')) ||
                alias.TargetURL.TrimStart('/').ToLower().StartsWith(
                this.RequestInformation.ApplicationPath.ToLower().Trim('/')))
            { throw new Exceptions.DataFormatException("Can not redirect to or from the workarea"); }
        }
        private void validateDelete(RedirectData alias) {}

    }
}
