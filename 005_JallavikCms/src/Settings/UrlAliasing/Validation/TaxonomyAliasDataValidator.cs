/*
 * Gates requests on taxonomy aliases. Before dispatching on the CRUD mode, validate requires that
 * aliasing is on in general, that taxonomy aliasing is on for the alias's site, and that a
 * MultiSite license exists when the site id is above zero. A read returns the alias unchanged for
 * callers with author or view permission. Create, update and delete always throw:
 * OperationInvalidException for admins and NotAthorizedException for others, so individual
 * taxonomy aliases cannot be changed through this path.
 */
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.Settings.UrlAliasing.Exceptions;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    class TaxonomyAliasDataValidator : IAliasDataValidator
    {
        /// <summary>
        /// Context for the permission checks only. Settings are fetched with the provider's request
        /// context.
        /// </summary>
        private EkRequestInformation _requestInformation;
        
        /// <summary>
        /// Initializes a new instance of the TaxonomyAliasDataValidator class
        /// </summary>
        /// <param name="requestInformation">Current request information instance</param>
        public TaxonomyAliasDataValidator(EkRequestInformation requestInformation)
        {
            _requestInformation = requestInformation;
        }
        
        public AliasData validate(AliasData oldAlias, AliasData alias, EkEnumeration.CRUDMode mode)
        {
            // alias is dereferenced for its SiteId before any check, so a null alias fails here.
            AliasSettings settings = ObjectFactory.GetAliasSettingsManager(
                ObjectFactory.GetRequestInfoProvider().GetRequestInformation()).Get(alias.SiteId);
            if (!Utilities.isAliasingEnabled()) { throw new FeatureDisabledException("Aliasing is not enabled"); }
            if (!settings.IsTaxonomyAliasingEnabled) { throw new FeatureDisabledException("Taxonomy aliasing is not enabled"); }
            if (alias.SiteId > 0 && !Utilities.IsMultiSiteLicensed()) { throw new LicenseViolationException("A MultiSite license key is required for this operation"); }

            // Modes other than these four skip validation and return the alias as given.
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
            // Non-admins never get this far. They get NotAthorizedException instead.
            throw new OperationInvalidException("An individual taxonomy alias cannot be created");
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
            throw new OperationInvalidException("An individual taxonomy alias cannot be updated");
        }
        private AliasData validateDelete(AliasData alias)
        {
            if (!Utilities.HasAdminPermissions(_requestInformation))
            { throw new NotAthorizedException(); }
            throw new OperationInvalidException("An individual taxonomy alias cannot be deleted");
        }
    }
}
