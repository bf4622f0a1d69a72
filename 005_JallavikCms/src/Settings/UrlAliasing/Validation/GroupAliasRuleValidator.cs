/*
 * Checks a group alias rule before it is created, read, updated or deleted. The validate entry
 * stores the request context in a field that the private helpers read. It then rejects the call
 * when aliasing or group aliasing is off, or when a site-scoped rule lacks a multi-site licence,
 * and dispatches on the CRUD mode. Create and update run the same sequence: permission, required
 * name and file extension, prefix normalisation and character checks, then extension, site and
 * duplicate lookups. Failures throw; a passing rule is returned with its prefix normalised and
 * LanguageId set to -1.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO.LicenseManager;
using Jallavik.Cms.Settings;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.Settings.UrlAliasing.Exceptions;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    class GroupAliasRuleValidator : IAliasRuleValidator
    {
        /// <summary>
        /// Request context for the current call. Every validate call overwrites it, and the private
        /// helpers read it.
        /// </summary>
        EkRequestInformation ekRequestInformation;
        /// <summary>
        /// Passes null, so the full overload takes the provider's current request.
        /// </summary>
        public AliasRuleData validate(AliasRuleData oldconfig, AliasRuleData newconfig, EkEnumeration.CRUDMode mode)
        {
            return validate(oldconfig, newconfig, mode, null);
        }
        public AliasRuleData validate(AliasRuleData oldConfig, AliasRuleData config, EkEnumeration.CRUDMode mode, EkRequestInformation requestInformation = null)
        {
            // Request information should always be passed as a parameter
            this.ekRequestInformation = requestInformation ?? ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            // Settings are looked up by the SiteId the caller supplied.
            AliasSettings alias_settings = ObjectFactory.GetAliasSettingsManager(ekRequestInformation).Get(config.SiteId);
            if (!Utilities.isAliasingEnabled(ekRequestInformation))
            {
                throw new FeatureDisabledException("Aliasing is not enabled");
            }
            if (!alias_settings.IsGroupAliasingEnabled)
            {
                throw new FeatureDisabledException("Group aliasing is not enabled");
            }
            // Only rules with SiteId above zero need the multi-site licence.
            if (config.SiteId > 0 && Utilities.IsMultiSiteLicensed(ekRequestInformation) == false)
            {
                throw new LicenseViolationException("A MultiSite license key is required for this operation");
            }
            // Modes other than the four listed return the rule unchanged.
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
            }
            return config;
        }
        private AliasRuleData validateCreate(AliasRuleData config)
        {
            char[] charsToTrim = { '/' };
            if (Utilities.HasAdminPermissions(ekRequestInformation) == false)
            {
                throw new NotAthorizedException();
            }
            if (string.IsNullOrEmpty(config.Name))
            {
                throw new DataFormatException("Name is Required.");
            }
            // A FileExtensionId of zero is rejected, so a group rule cannot be saved without a
            // file extension.
            if (config.FileExtensionId == 0)
            {
                throw new DataFormatException("File extension is required");
            }
            // A missing prefix becomes empty, so the string calls below never run on null.
            if (config.Prefix == null)
            {
                config.Prefix = "";
            }
            // All leading and trailing slashes are stripped: /products/sale/ becomes
            // products/sale, and //a// becomes a. Because this happens before the duplicate check,
            // /a/ and a are treated as the same prefix.
            if (config.Prefix.StartsWith("/"))
            {
                config.Prefix = config.Prefix.TrimStart(charsToTrim);
            }
            if (config.Prefix.EndsWith("/"))
            {
                config.Prefix = config.Prefix.TrimEnd(charsToTrim);
            }
            
            
         

            // Both character checks raise the same message, so a caller cannot tell which one
            // failed.
            if (Utilities.HasInvalidCharacters(config.Prefix) )
            {
                throw new DataFormatException("Alias path contains invalid characters");
            }
            if (Utilities.HasDosReservedWord(config.Prefix))
            {
                throw new DataFormatException("Alias path contains invalid characters");
            }
            // Set to -1 whatever the caller sent.
            config.LanguageId = -1;
            if (!Utilities.IsvalidFileExtension(config, ekRequestInformation))
            {
                throw new DataFormatException("Invalid File Extension ID.");
            }
            if (!Utilities.IsValidSiteId(config, ekRequestInformation))
            {
                throw new DataFormatException("Invalid Site ID.");
            }
            // The name is checked before the rule contents, so a clash on both reports the name.
            if (CheckForDuplicateGroupRuleName(config))
            {
                throw new DataFormatException("AliasRule Name Already Exists.");
            }
            if (CheckForDuplicateGroupRule(config))
            {
                throw new DataFormatException("Cannot Create Duplicate Rule.");
            }
            return config;
        }
        /// <summary>
        /// Any one of admin, author or view rights is enough to read a rule.
        /// </summary>
        private AliasRuleData validateRead(AliasRuleData config)
        {
            if (Utilities.HasAdminPermissions(ekRequestInformation) || Utilities.HasAuthorPermissions(ekRequestInformation) || Utilities.HasViewPermissions(ekRequestInformation))
            {
                return config;
            }
            else
            {
                throw new NotAthorizedException();
            }
        }
        /// <summary>
        /// Runs the same steps as validateCreate. The duplicate checks skip the rule's own Id, so
        /// saving an unchanged rule does not clash with itself.
        /// </summary>
        private AliasRuleData validateUpdate(AliasRuleData oldConfig, AliasRuleData config)
        {
            char[] charsToTrim = { '/' };
            if (Utilities.HasAdminPermissions(ekRequestInformation) == false)
            {
                throw new NotAthorizedException();
            }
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
                config.Prefix = config.Prefix.TrimStart(charsToTrim);
            }
            if (config.Prefix.EndsWith("/"))
            {
                config.Prefix = config.Prefix.TrimEnd(charsToTrim);
            }
            if (Utilities.HasInvalidCharacters(config.Prefix) )
            {
                throw new DataFormatException("Alias path contains invalid characters");
            }
            if (Utilities.HasDosReservedWord(config.Prefix))
            {
                throw new DataFormatException("Alias path contains invalid characters");
            }
            config.LanguageId = -1;
            if (!Utilities.IsvalidFileExtension(config, ekRequestInformation))
            {
                throw new DataFormatException("Invalid File Extension ID.");
            }
            if (!Utilities.IsValidSiteId(config, ekRequestInformation))
            {
                throw new DataFormatException("Invalid Site ID.");
            }
            if (CheckForDuplicateGroupRuleName(config))
            {
                throw new DataFormatException("AliasRule Name Already Exists.");
            }
            if (CheckForDuplicateGroupRule(config))
            {
                throw new DataFormatException("Cannot Create Duplicate Rule.");
            }
            return config;
        }
        /// <summary>
        /// Delete only requires admin rights; none of the rule's fields are checked.
        /// </summary>
        private AliasRuleData validateDelete(AliasRuleData config)
        {
            if (Utilities.HasAdminPermissions(ekRequestInformation) == false)
            {
                throw new NotAthorizedException();
            }
            return config;
        }
        /// <summary>
        /// A duplicate is another rule of the same type with the same file extension, normalised
        /// prefix and SiteId. A null list counts as no match.
        /// </summary>
        private bool CheckForDuplicateGroupRule(AliasRuleData config)
        {
            bool IsDuplicate = false;
            IAliasRuleManager aliasRuleManager = ObjectFactory.GetAliasRuleManager(ekRequestInformation);
            AliasRuleCriteria aliasRuleCriteria = new AliasRuleCriteria();
            CriteriaFilterGroup<AliasRuleProperty> filterGroup = new CriteriaFilterGroup<AliasRuleProperty>();
            // On update this skips the rule being saved; on create the Id is 0 and nothing is
            // skipped.
            if (config.Id != 0)
            {
                filterGroup.AddFilter(AliasRuleProperty.Id, CriteriaFilterOperator.NotEqualTo, config.Id);
            }
            filterGroup.AddFilter(AliasRuleProperty.Type, CriteriaFilterOperator.EqualTo, config.Type);
            filterGroup.AddFilter(AliasRuleProperty.FileExtensionId, CriteriaFilterOperator.EqualTo, config.FileExtensionId);
            filterGroup.AddFilter(AliasRuleProperty.Prefix, CriteriaFilterOperator.EqualTo, config.Prefix);
            filterGroup.AddFilter(AliasRuleProperty.SiteId, CriteriaFilterOperator.EqualTo, config.SiteId);
            aliasRuleCriteria.FilterGroups.Add(filterGroup);
            List<AliasRuleData> aliasRuleList = aliasRuleManager.GetList(aliasRuleCriteria);
            if (aliasRuleList != null)
            {
                if (aliasRuleList.Any())
                {
                    IsDuplicate = true;
                }
            }
            return IsDuplicate;
        }
        /// <summary>
        /// Names are compared across all sites here. Only Name, Type and the Id exclusion filter
        /// the search, so two group rules of the same type cannot share a name even on different
        /// sites, unlike the folder validator, which also filters by SiteId.
        /// </summary>
        private bool CheckForDuplicateGroupRuleName(AliasRuleData config)
        {
            bool IsDuplicate = false;
            IAliasRuleManager aliasRuleManager = ObjectFactory.GetAliasRuleManager(ekRequestInformation);
            AliasRuleCriteria aliasRuleCriteria = new AliasRuleCriteria();
            CriteriaFilterGroup<AliasRuleProperty> filterGroup = new CriteriaFilterGroup<AliasRuleProperty>();
            filterGroup.AddFilter(AliasRuleProperty.Name, CriteriaFilterOperator.EqualTo, config.Name);
            if (config.Id != 0)
            {
                filterGroup.AddFilter(AliasRuleProperty.Id, CriteriaFilterOperator.NotEqualTo, config.Id);
            }
            filterGroup.AddFilter(AliasRuleProperty.Type, CriteriaFilterOperator.EqualTo, config.Type);
            aliasRuleCriteria.FilterGroups.Add(filterGroup);
            List<AliasRuleData> aliasRuleList = aliasRuleManager.GetList(aliasRuleCriteria);
            if (aliasRuleList != null)
            {
                if (aliasRuleList.Any())
                {
                    IsDuplicate = true;
                }
            }
            return IsDuplicate;
        }
    }
}
