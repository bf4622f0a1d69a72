/*
 * Validates user alias rules for create, read, update and delete. The public entry point picks up
 * the request information (the one passed in, or the current one), loads that site's alias
 * settings, then requires aliasing to be enabled, user aliasing to be enabled for the site, and a
 * multisite license for any site id above zero before it dispatches on the mode. Create and update
 * normalise the prefix, force the language id, run the replacement character map through the
 * replacement validator, and then query the rule manager to reject duplicate names and duplicate
 * rules. The request information field is shared by every private check and by both duplicate
 * queries.
 */
namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    using System.Linq;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using Jallavik.Cms.Settings.UrlAliasing.Exceptions;

    internal class UserAliasRuleValidator : IAliasRuleValidator
    {
        /// <summary>
        /// Assigned at the start of every validate call; the private checks and duplicate queries
        /// read it rather than taking it as a parameter.
        /// </summary>
        private EkRequestInformation ekRequestInformation;
        public AliasRuleData validate(AliasRuleData oldconfig, AliasRuleData newconfig, EkEnumeration.CRUDMode mode)
        {
            // The three-argument overload passes null, so the current request information is used.
            return validate(oldconfig, newconfig, mode, null);
        }

        public AliasRuleData validate(AliasRuleData oldConfig, AliasRuleData config, EkEnumeration.CRUDMode mode, EkRequestInformation requestInformation = null)
        {
            this.ekRequestInformation = requestInformation ?? ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            // config is dereferenced here before any other check, so a null config fails at this
            // point; the settings come from the rule's own site.
            var settings = ObjectFactory.GetAliasSettingsManager(ekRequestInformation).Get(config.SiteId);

            if (!Utilities.isAliasingEnabled())
            {
                throw new FeatureDisabledException("Aliasing is not enabled");
            }

            if (!settings.IsUserAliasingEnabled)
            {
                throw new FeatureDisabledException("User aliasing is not enabled");
            }

            // Site id 0 passes without a multisite license; only positive site ids need one.
            if (config.SiteId > 0 && !Utilities.IsMultiSiteLicensed())
            {
                throw new LicenseViolationException("A MultiSite license key is required for this operation");
            }

            // A mode outside the four cases returns config unchanged once the general checks above
            // have passed.
            switch (mode)
            {
                case EkEnumeration.CRUDMode.Create:
                    config = validateCreate(config);

                    break;
                case EkEnumeration.CRUDMode.Read:
                    config = validateRead(config);

                    break;
                case EkEnumeration.CRUDMode.Update:
                    config = validateUpdate(oldConfig, config);
                    break;
                case EkEnumeration.CRUDMode.Delete:
                    config = validateDelete(config);
                    break;
                default:
                    break;
            }

            return config;
        }

        private AliasRuleData validateCreate(AliasRuleData config)
        {
            if (!Utilities.HasAdminPermissions(this.ekRequestInformation))
            {
                throw new NotAthorizedException();
            }

            char[] trimSlash = { '/' };

            if (string.IsNullOrEmpty(config.Name))
            {
                throw new DataFormatException("Name is Required.");
            }

            // A file extension id of 0 is treated as missing; IsvalidFileExtension below checks
            // any nonzero value.
            if (config.FileExtensionId == 0)
            {
                throw new DataFormatException("File extension is required");
            }

            if (config.Prefix == null)
            {
                config.Prefix = string.Empty;
            }

            // Strips every leading and trailing slash, for example "//people/" becomes "people/"
            // and then "people", so stored prefixes never begin or end with '/'.
            if (config.Prefix.StartsWith("/"))
            {
                config.Prefix = config.Prefix.TrimStart(trimSlash);
            }
            if (config.Prefix.EndsWith("/"))
            {
                config.Prefix = config.Prefix.TrimEnd(trimSlash);
            }

            if (Utilities.HasInvalidCharacters(config.Prefix))
            {
                throw new DataFormatException("Alias path contains invalid characters");
            }

            // Reserved-word failures use the same message as invalid characters, so callers cannot
            // tell the two cases apart.
            if (Utilities.HasDosReservedWord(config.Prefix))
            {
                throw new DataFormatException("Alias path contains invalid characters");
            }

            // Every user rule that is created or updated is stored with language id -1.
            config.LanguageId = -1;

            /* check the replacementCharElements aginest the validator
             * */
            var checkReplacementCharElements = ObjectFactory.GetReplacementCharacterValidator(ekRequestInformation);
            // The map is checked as a Create operation, and whatever list the validator returns
            // replaces the map on config.
            config.ReplacementCharacterMap = checkReplacementCharElements.validate(config.ReplacementCharacterMap, EkEnumeration.CRUDMode.Create);

            if (!Utilities.IsvalidFileExtension(config))
            {
                throw new DataFormatException("Invalid File Extension ID.");
            }

            if (!Utilities.IsValidSiteId(config))
            {
                throw new DataFormatException("Invalid Site ID.");
            }

            // The name check runs before the rule check, so a rule that breaks both rules reports
            // the name error.
            if (CheckForDuplicateUserRuleName(config))
            {
                throw new DataFormatException("AliasRule Name Already Exists.");
            }

            if (CheckForDuplicateUserRule(config))
            {
                throw new DataFormatException("Cannot Create Duplicate Rule.");
            }

            return config;
        }

        private AliasRuleData validateRead(AliasRuleData config)
        {
            // Reading is allowed to admins, authors or viewers, a wider set than the admin-only
            // create, update and delete.
            if (Utilities.HasAdminPermissions(this.ekRequestInformation) || Utilities.HasAuthorPermissions(this.ekRequestInformation) || Utilities.HasViewPermissions(this.ekRequestInformation) == true)
            {
                return config;
            }
            else
            {
                throw new NotAthorizedException();
            }
        }

        /// <summary>
        /// Runs the same steps as create, including the Create mode check of the replacement map;
        /// the duplicate queries leave out the rule's own id so an unchanged rule does not match
        /// itself.
        /// </summary>
        private AliasRuleData validateUpdate(AliasRuleData oldConfig, AliasRuleData config)
        {
            if (!Utilities.HasAdminPermissions(this.ekRequestInformation))
            {
                throw new NotAthorizedException();
            }

            char[] trimSlash = { '/' };

            if (string.IsNullOrEmpty(config.Name))
            {
                throw new DataFormatException("Name is Required.");
            }

            if (config.FileExtensionId == 0)
            {
                throw new DataFormatException("File extension is required");
            }

            if (config.Prefix == null)
            {
                config.Prefix = "";
            }

            if (config.Prefix.StartsWith("/"))
            {
                config.Prefix = config.Prefix.TrimStart(trimSlash);
            }
            if (config.Prefix.EndsWith("/"))
            {
                config.Prefix = config.Prefix.TrimEnd(trimSlash);
            }

            if (Utilities.HasInvalidCharacters(config.Prefix))
            {
                throw new DataFormatException("Alias path contains invalid characters");
            }

            if (Utilities.HasDosReservedWord(config.Prefix))
            {
                throw new DataFormatException("Alias path contains invalid characters");
            }

            config.LanguageId = -1;

            /* check the replacementCharElements aginest the validator
             * */
            var checkReplacementCharElements = ObjectFactory.GetReplacementCharacterValidator(ekRequestInformation);
            config.ReplacementCharacterMap = checkReplacementCharElements.validate(config.ReplacementCharacterMap, EkEnumeration.CRUDMode.Create);

            if (!Utilities.IsvalidFileExtension(config))
            {
                throw new DataFormatException("Invalid File Extension ID.");
            }

            if (!Utilities.IsValidSiteId(config))
            {
                throw new DataFormatException("Invalid Site ID.");
            }

            if (CheckForDuplicateUserRuleName(config))
            {
                throw new DataFormatException("AliasRule Name Already Exists.");
            }

            if (CheckForDuplicateUserRule(config))
            {
                throw new DataFormatException("Cannot Create Duplicate Rule.");
            }

            return config;
        }

        /// <summary>
        /// Delete checks only for admin permissions; it looks at nothing else on the rule.
        /// </summary>
        private AliasRuleData validateDelete(AliasRuleData config)
        {
            if (!Utilities.HasAdminPermissions(this.ekRequestInformation))
            {
                throw new NotAthorizedException();
            }

            return config;
        }

        /// <summary>
        /// A duplicate is another stored rule with the same type, file extension, prefix and site.
        /// For example, saving rule 7 with prefix "people" on site 0 returns true if rule 9 already
        /// has those same values.
        /// </summary>
        private bool CheckForDuplicateUserRule(AliasRuleData config)
        {
            var returnvalue = false;

            // see if a matching user alias rule already exists.
            var manager = ObjectFactory.GetAliasRuleManager(ekRequestInformation);
            var criteria = new AliasRuleCriteria();
            var filters1 = new CriteriaFilterGroup<AliasRuleProperty>();

            // A zero id means the rule is new, so there is no own row to exclude.
            if (config.Id != 0) { filters1.AddFilter(AliasRuleProperty.Id, CriteriaFilterOperator.NotEqualTo, config.Id); }
            filters1.AddFilter(AliasRuleProperty.Type, CriteriaFilterOperator.EqualTo, config.Type);
            filters1.AddFilter(AliasRuleProperty.FileExtensionId, CriteriaFilterOperator.EqualTo, config.FileExtensionId);
            filters1.AddFilter(AliasRuleProperty.Prefix, CriteriaFilterOperator.EqualTo, config.Prefix);
            filters1.AddFilter(AliasRuleProperty.SiteId, CriteriaFilterOperator.EqualTo, config.SiteId);
            criteria.FilterGroups.Add(filters1);

            var existingRules = manager.GetList(criteria);
            // A null or empty result from the manager means no duplicate was found.
            if (existingRules != null && existingRules.Any())
                returnvalue = true;

            return returnvalue;
        }

        /// <summary>
        /// Names must be unique only among rules of the same type; no site filter is added, so the
        /// same name on another site of that type also counts as taken.
        /// </summary>
        private bool CheckForDuplicateUserRuleName(AliasRuleData config)
        {
            var returnvalue = false;

            var manager = ObjectFactory.GetAliasRuleManager(ekRequestInformation);
            var criteria = new AliasRuleCriteria();
            var filters1 = new CriteriaFilterGroup<AliasRuleProperty>();
            filters1.AddFilter(AliasRuleProperty.Name, CriteriaFilterOperator.EqualTo, config.Name);

            if (config.Id != 0) { filters1.AddFilter(AliasRuleProperty.Id, CriteriaFilterOperator.NotEqualTo, config.Id); }

            filters1.AddFilter(AliasRuleProperty.Type, CriteriaFilterOperator.EqualTo, config.Type);
            criteria.FilterGroups.Add(filters1);

            var existingRules = manager.GetList(criteria);

            if (existingRules != null && existingRules.Any())
                returnvalue = true;

            return returnvalue;
        }
    }
}
