namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using Jallavik.Cms.Settings.UrlAliasing.Exceptions;

    /// <summary>
    /// The group alias data validator.
    /// </summary>
    internal class GroupAliasDataValidator : IAliasDataValidator
    {
        /// <summary>
        /// Object level EkRequestInformation object.
        /// </summary>
        private EkRequestInformation _requestInformation;

        /// <summary>
        /// Constructor with required <see cref="EkRequestInformation"/> object.
        /// </summary>
        /// <param name="requestInformation">The <see cref="EkRequestInformation"/> object.</param>
        public GroupAliasDataValidator(EkRequestInformation requestInformation)
        {
            _requestInformation = requestInformation;
        }

        /// <summary>
        /// Validates an <see cref="AliasData"/> instance primarily for conforming to security and multisite license level access.
        /// </summary>
        /// <param name="oldAlias">The current state of the <see cref="AliasData"/> object before changes are made, used during CRUDMode.Update operations.</param>
        /// <param name="alias">The <see cref="AliasData"/> object to validate.</param>
        /// <param name="mode">The <see cref="EkEnumeration.CRUDMode"/> of the operation.</param>
        /// <returns>The validated <see cref="AliasData"/> object.</returns>
        public AliasData validate(AliasData oldAlias, AliasData alias, EkEnumeration.CRUDMode mode)
        {
            // Settings are read with the ambient request, not the one given to the constructor,
            // and are read for the alias's own site.
            var settings = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation()).Get(alias.SiteId);

            if (!Utilities.isAliasingEnabled())
            {
                throw new FeatureDisabledException("Aliasing is not enabled");
            }

            if (!settings.IsGroupAliasingEnabled)
            {
                throw new FeatureDisabledException("Group aliasing is not enabled");
            }

            // Any positive site id needs the multisite licence. The default site does not.
            if (alias.SiteId > 0 && !Utilities.IsMultiSiteLicensed())
            {
                throw new LicenseViolationException("A MultiSite license key is required for this operation");
            }

            switch (mode)
            {
                case EkEnumeration.CRUDMode.Create:
                    alias = validateCreate(alias);
                    break;
                case EkEnumeration.CRUDMode.Read:
                    alias = validateRead(alias);
                    break;
                case EkEnumeration.CRUDMode.Update:
                    alias = validateUpdate(oldAlias, alias);
                    break;
                case EkEnumeration.CRUDMode.Delete:
                    alias = validateDelete(alias);
                    break;
                default:
                    break;
            }

            return alias;
        }

        /// <summary>
        /// Validates an Alias for a CREATE Crud operation.
        /// </summary>
        /// <param name="alias">The <see cref="AliasData"/> object to validate.</param>
        /// <returns>The validated <see cref="AliasData"/> object.</returns>
        private AliasData validateCreate(AliasData alias)
        {
            // The admin check comes first, so a caller who is not an admin gets a not-authorised
            // error rather than the invalid-operation error.
            if (!Utilities.HasAdminPermissions(this._requestInformation))
            {
                throw new NotAthorizedException();
            }

            // Group aliases come only from group alias rules, so creating one directly is always
            // rejected, even for admins.
            throw new OperationInvalidException("An individual group alias cannot be created");
        }

        /// <summary>
        /// Validates an Alias for a READ CRUD operation.
        /// </summary>
        /// <param name="alias">The <see cref="AliasData"/> object to validate.</param>
        /// <returns>The validated <see cref="AliasData"/> object.</returns>
        private AliasData validateRead(AliasData alias)
        {
            // Unlike the user rule read, admin rights alone do not grant access here, and the view
            // check does not take the stored request.
            if (Utilities.HasAuthorPermissions(_requestInformation) || Utilities.HasViewPermissions() == true)
            {
                return alias;
            }
            else
            {
                throw new NotAthorizedException();
            }
        }

        /// <summary>
        /// Validates an Alias for a UPDATE CRUD operation.
        /// </summary>
        /// <param name="oldAlias">The <see cref="AliasData"/> object initial state prior to changes.</param>
        /// <param name="alias">The <see cref="AliasData"/> object to validate.</param>
        /// <returns>The validated <see cref="AliasData"/> object.</returns>
        private AliasData validateUpdate(AliasData oldAlias, AliasData alias)
        {
            if (!Utilities.HasAdminPermissions(this._requestInformation))
            {
                throw new NotAthorizedException();
            }

            // Always rejected after the permission check. Group aliases cannot be edited one at a
            // time.
            throw new OperationInvalidException("An individual group alias cannot be updated");
        }

        /// <summary>
        /// Validates an Alias for a DELETE CRUD operation.
        /// </summary>
        /// <param name="alias">The <see cref="AliasData"/> object to validate.</param>
        /// <returns>The validated <see cref="AliasData"/> object.</returns>
        /// <exception cref="NotAthorizedException">Thrown if the user does not have sufficient permissions to perform the operation.</exception>
        /// <exception cref="OperationInvalidException">Thrown if the attempted operation is not valid.</exception>
        private AliasData validateDelete(AliasData alias)
        {
            if (!Utilities.HasAdminPermissions(this._requestInformation))
            {
                throw new NotAthorizedException();
            }                   
                    
            // Always rejected after the permission check. Individual group aliases cannot be
            // removed.
            throw new OperationInvalidException("An individual group alias cannot be deleted");               
        }
    }
}
