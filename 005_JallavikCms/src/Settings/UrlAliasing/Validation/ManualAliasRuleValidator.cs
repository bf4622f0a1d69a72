namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    using System;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using Jallavik.Cms.Settings.UrlAliasing.Exceptions;

    /// <summary>
    /// Validates manual alias rules.
    /// </summary>
    internal class ManualAliasRuleValidator : IAliasRuleValidator
    {
        /// <summary>
        /// Set at the start of each four-argument validate call and read by the permission checks,
        /// so one instance shared across concurrent requests would mix their request information.
        /// </summary>
        private EkRequestInformation ekRequestInformation;

        /// <summary>
        /// Method to Validate the rule.
        /// </summary>
        /// <param name="oldconfig">Object of AliasRuleData.</param>
        /// <param name="newconfig">Object of AliasRuleData.</param>
        /// <param name="mode">Object of CRUDMode.</param>
        /// <returns>AliasRuleData Object.</returns>
        public AliasRuleData validate(AliasRuleData oldconfig, AliasRuleData newconfig, EkEnumeration.CRUDMode mode)
        {
            return this.validate(oldconfig, newconfig, mode, null);
        }

        /// <summary>
        /// Method to Validate the rule.
        /// </summary>
        /// <param name="oldConfig">Object of AliasRuleData.</param>
        /// <param name="config">Object of AliasRuleData.</param>
        /// <param name="mode">Object of CRUDMode.</param>
        /// <param name="requestInformation">The request information.</param>
        /// <returns>
        /// AliasRuleData Object.
        /// </returns>
        public AliasRuleData validate(AliasRuleData oldConfig, AliasRuleData config, EkEnumeration.CRUDMode mode, EkRequestInformation requestInformation = null)
        {
            // A null argument falls back to the current request's information; both the settings
            // lookup and every permission check below use this value.
            this.ekRequestInformation = requestInformation ?? ObjectFactory.GetRequestInfoProvider().GetRequestInformation();

            // The site settings are loaded before the global aliasing check, so this lookup runs
            // even when aliasing is off.
            var siteAliasSettings = ObjectFactory.GetAliasSettingsManager(this.ekRequestInformation).Get(config.SiteId);

            // Checks run in a fixed order: global aliasing, then manual aliasing for the site,
            // then the MultiSite licence, then the per-mode rules.
            if (!Utilities.isAliasingEnabled())
            {
                throw new FeatureDisabledException("Aliasing is not enabled");
            }

            if (!siteAliasSettings.IsManualAliasingEnabled)
            {
                throw new FeatureDisabledException("Manual aliasing is not enabled");
            }

            // Site id 0 needs no MultiSite licence; any positive site id does.
            if (config.SiteId > 0 && !Utilities.IsMultiSiteLicensed())
            {
                throw new LicenseViolationException("A MultiSite license key is required for this operation");
            }

            // A mode outside the four listed cases falls through and returns the rule unchanged,
            // with no permission check.
            switch (mode)
            {
                case EkEnumeration.CRUDMode.Create:
                    config = this.validateCreate(config);
                    break;
                case EkEnumeration.CRUDMode.Read:
                    config = this.validateRead(config);
                    break;
                case EkEnumeration.CRUDMode.Update:
                    config = this.validateUpdate(oldConfig, config);
                    break;
                case EkEnumeration.CRUDMode.Delete:
                    config = this.validateDelete(config);
                    break;
            }

            return config;
        }

        /// <summary>
        /// Method to check the Validation on create manual rule.
        /// </summary>
        /// <param name="config">Object of AliasRuleData.</param>
        /// <returns>AliasRuleData Object.</returns>
        private AliasRuleData validateCreate(AliasRuleData config)
        {
            // A non-admin gets NotAthorizedException before the fixed refusal below, so the two
            // callers see different errors.
            if (!Utilities.HasAdminPermissions(this.ekRequestInformation))
            {
                throw new NotAthorizedException();
            }

            // Creating always fails once the admin check passes, because a manual rule is treated
            // as already existing.
            throw new OperationInvalidException("A manual rule already exists");
        }

        /// <summary>
        /// Method to check the Validation on read manual rule.
        /// </summary>
        /// <param name="config">Object of AliasRuleData.</param>
        /// <returns>AliasRuleData Object.</returns>
        private AliasRuleData validateRead(AliasRuleData config)
        {
            // Reading is open to admin, author or view permission; every other mode needs admin.
            if (Utilities.HasAdminPermissions(this.ekRequestInformation) || Utilities.HasAuthorPermissions(this.ekRequestInformation) || Utilities.HasViewPermissions(this.ekRequestInformation))
            {
                return config;
            }

            throw new NotAthorizedException();
        }

        /// <summary>
        /// Method to check the Validation on update manual rule.
        /// </summary>
        /// <param name="oldConfig">Object of AliasRuleData.</param>
        /// <param name="config">Object of AliasRuleData.</param>
        /// <returns>AliasRuleData Object.</returns>
        private AliasRuleData validateUpdate(AliasRuleData oldConfig, AliasRuleData config)
        {
            if (!Utilities.HasAdminPermissions(this.ekRequestInformation))
            {
                throw new NotAthorizedException();
            }

            return config;
        }

        /// <summary>
        /// Method to check the Validation on delete manual rule.
        /// </summary>
        /// <param name="config">Object of AliasRuleData.</param>
        /// <returns>AliasRuleData Object.</returns>
        private AliasRuleData validateDelete(AliasRuleData config)
        {
            if (!Utilities.HasAdminPermissions(this.ekRequestInformation))
            {
                throw new NotAthorizedException();
            }

            // Deleting always fails for admins, so the manual rule cannot be removed through this
            // path.
            throw new OperationInvalidException("Manual rule cannot be deleted");
        }
    }
}
