/*
 * Gates requests on folder aliases. validate first requires that aliasing is on in general, that
 * folder aliasing is on for the alias's site, and, when the site id is above zero, that a
 * MultiSite license exists. It then dispatches on the CRUD mode. Only a read can pass, and it
 * returns the alias unchanged if the caller has author or view permission. Create, update and
 * delete always throw: admins get OperationInvalidException and everyone else gets
 * NotAthorizedException.
 */
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.Settings.UrlAliasing.Exceptions;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    class FolderAliasDataValidator : IAliasDataValidator
    {
        /// <summary>
        /// Request context used only by the permission checks. The settings lookup in validate gets
        /// its own context from the request info provider.
        /// </summary>
        private EkRequestInformation _requestInformation;
        
        /// <summary>
        /// Initializes a new instance of the FolderAliasDataValidator class
        /// </summary>
        /// <param name="requestInformation">Current request information instance</param>
        public FolderAliasDataValidator(EkRequestInformation requestInformation)
        {
            _requestInformation = requestInformation;
        }
        
        public AliasData validate(AliasData oldAlias, AliasData alias, EkEnumeration.CRUDMode mode)
        {
            // Settings are loaded for alias.SiteId before any enabled check runs, so alias must
            // not be null even when aliasing is off.
            AliasSettings settings = ObjectFactory.GetAliasSettingsManager(
                ObjectFactory.GetRequestInfoProvider().GetRequestInformation()).Get(alias.SiteId);
            if (!Utilities.isAliasingEnabled()) { throw new FeatureDisabledException("Aliasing is not enabled"); }
            if (!settings.IsFolderAliasingEnabled) { throw new FeatureDisabledException("Folder aliasing is not enabled"); }
            if (alias.SiteId > 0 && !Utilities.IsMultiSiteLicensed()) { throw new LicenseViolationException("A MultiSite license key is required for this operation"); }

            // A mode outside these four cases matches nothing, and the alias is returned
            // untouched.
            switch (mode)
            {
                case EkEnumeration.CRUDMode.Create: alias = validateCreate(alias); break;
                case EkEnumeration.CRUDMode.Read: alias = validateRead(alias); break;
                case EkEnumeration.CRUDMode.Update: alias = validateUpdate(oldAlias, alias); break;
                case EkEnumeration.CRUDMode.Delete: alias = validateDelete(alias); break;
            }
            return alias;
        }
        private AliasData validateCreate(AliasData alias)
        {
            if (!Utilities.HasAdminPermissions(_requestInformation))
            { throw new NotAthorizedException(); }
            // Only admins reach this line. The permission check decides which of the two
            // exceptions the caller sees.
            throw new OperationInvalidException("An individual folder alias cannot be created");
        }
        private AliasData validateRead(AliasData alias) 
        {
            if (!Utilities.HasAuthorPermissions(_requestInformation) && !Utilities.HasViewPermissions())
            { throw new NotAthorizedException(); }
            return alias; 
        }
        private AliasData validateUpdate(AliasData oldAlias, AliasData alias)
        {
            if (!Utilities.HasAdminPermissions(_requestInformation))
            { throw new NotAthorizedException(); }
            throw new OperationInvalidException("An individual folder alias cannot be updated");
        }
        private AliasData validateDelete(AliasData alias)
        {
            if (!Utilities.HasAdminPermissions(_requestInformation))
            { throw new NotAthorizedException(); }
            throw new OperationInvalidException("An individual folder alias cannot be deleted");
        }
    }
}
