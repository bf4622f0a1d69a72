/*
 * Checks taxonomy alias rule data before a create, read, update or delete and returns the config,
 * sometimes changed. The four-argument validate first resolves the request information into a
 * field, then runs gates in a fixed order: global aliasing, the site's taxonomy aliasing switch,
 * and a MultiSite licence when SiteId is positive. It then dispatches on the CRUD mode. Create and
 * update run the same chain of permission, field, lookup and duplicate checks, and the first
 * failure throws. The private helpers read the request information from the field, so they only
 * work after validate has set it.
 */
namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    using System;
    using System.Linq;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Organization;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using Jallavik.Cms.Settings.UrlAliasing.Exceptions;

    /// <summary>
    /// Validates taxonomy alias rules.
    /// </summary>
    internal class TaxonomyAliasRuleValidator : IAliasRuleValidator
    {
        /// <summary>
        /// Overwritten at the start of every four-argument validate call and read by every
        /// permission check and manager lookup below, so it always holds the context of the latest
        /// call on this instance.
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
            // Passing null makes the overload fall back to the request information from the
            // provider.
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
            // This must run before anything else, because the settings lookup, the permission
            // checks and the taxonomy and rule managers all use this field; caller-supplied
            // information takes priority over the current request.
            this.ekRequestInformation = requestInformation ?? ObjectFactory.GetRequestInfoProvider().GetRequestInformation();

            // config.SiteId is read here, before any feature check, so a null config fails at this
            // point and never reaches the gates below.
            var siteAliasSettings = ObjectFactory.GetAliasSettingsManager(this.ekRequestInformation).Get(config.SiteId);

            if (!Utilities.isAliasingEnabled())
            {
                throw new FeatureDisabledException("Aliasing is not enabled");
            }

            if (!siteAliasSettings.IsTaxonomyAliasingEnabled)
            {
                throw new FeatureDisabledException("Taxonomy aliasing is not enabled");
            }

            // SiteId 0 skips the licence check; for example, SiteId 5 on an install without a
            // MultiSite licence throws here, before any permission check.
            if (config.SiteId > 0 && !Utilities.IsMultiSiteLicensed())
            {
                throw new LicenseViolationException("A MultiSite license key is required for this operation");
            }

            // Any mode value other than these four leaves config untouched and returns it as is.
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
        /// Method to check the Validation on create taxonomy rule.
        /// </summary>
        /// <param name="config">Object of AliasRuleData.</param>
        /// <returns>AliasRuleData Object.</returns>
        private AliasRuleData validateCreate(AliasRuleData config)
        {
            // Permission is checked first, so a non-admin gets NotAthorizedException even when the
            // data is also invalid.
            if (!Utilities.HasAdminPermissions(this.ekRequestInformation))
            {
                throw new NotAthorizedException();
            }

            if (string.IsNullOrEmpty(config.Name))
            {
                throw new DataFormatException("Name is Required.");
            }

            // Both -1 and 0 count as no source, so a negative ID other than -1 gets past this test
            // and is left to the taxonomy lookup in IsValidExcludePathId.
            if (config.SourceId == -1 || config.SourceId == 0)
            {
                throw new InvalidSourceException();
            }

            // Default page type is turned into ID here, so the returned config and the duplicate
            // query both use ID rather than Default.
            if (config.PageTypeId == EkEnumeration.AutoAliasNameType.Default)
            {
                config.PageTypeId = EkEnumeration.AutoAliasNameType.ID;
            }

            // This failure throws a base Exception rather than one of the alias-specific types;
            // the duplicate checks further down skip the language filter when LanguageId is -1.
            if (config.LanguageId == 0 || !Utilities.IsValidLanguageID(config.LanguageId))
            {
                throw new Exception(" Please Enter Valid Active Language Id. ");
            }

            if (!Utilities.IsvalidFileExtension(config))
            {
                throw new DataFormatException("Invalid File Extension ID.");
            }

            // Besides returning false, this helper can throw on its own with "Invalid Exclude Path
            // ID." or "Invalid Source ID." when a taxonomy lookup finds nothing.
            if (!this.IsValidExcludePathId(config))
            {
                throw new DataFormatException("Invalid Exclude Path ID.");
            }

            if (!Utilities.IsValidSiteId(config))
            {
                throw new DataFormatException("Invalid Site ID.");
            }

            // The name check runs before the full-rule check, so a config that clashes on both
            // reports the name clash.
            if (this.CheckForDuplicateTaxonomyRuleName(config))
            {
                throw new DataFormatException("AliasRule Name Already Exists.");
            }

            if (this.CheckForDuplicateTaxonomyRule(config))
            {
                throw new DataFormatException("Cannot Create Duplicate Rule.");
            }

            return config;
        }

        /// <summary>
        /// Method to check the Validation on read taxonomy rule.
        /// </summary>
        /// <param name="config">Object of AliasRuleData.</param>
        /// <returns>AliasRuleData Object.</returns>
        private AliasRuleData validateRead(AliasRuleData config)
        {
            if (Utilities.HasAdminPermissions(this.ekRequestInformation) || Utilities.HasAuthorPermissions(this.ekRequestInformation) || Utilities.HasViewPermissions(this.ekRequestInformation))
            {
                return config;
            }

            throw new NotAthorizedException();
        }

        /// <summary>
        /// Method to check the Validation on update taxonomy rule.
        /// </summary>
        /// <param name="oldConfig">Object of AliasRuleData.</param>
        /// <param name="config">Object of AliasRuleData.</param>
        /// <returns>AliasRuleData Object.</returns>
        private AliasRuleData validateUpdate(AliasRuleData oldConfig, AliasRuleData config)
        {
            // Update repeats the create checks in the same order; because config.Id is nonzero for
            // an existing rule, the duplicate queries exclude that rule, so saving it unchanged is
            // not reported as its own duplicate.
            if (!Utilities.HasAdminPermissions(this.ekRequestInformation))
            {
                throw new NotAthorizedException();
            }

            if (string.IsNullOrEmpty(config.Name))
            {
                throw new DataFormatException("Name is Required.");
            }

            if (config.SourceId == -1 || config.SourceId == 0)
            {
                throw new InvalidSourceException();
            }

            if (config.PageTypeId == EkEnumeration.AutoAliasNameType.Default)
            {
                config.PageTypeId = EkEnumeration.AutoAliasNameType.ID;
            }

            if (config.LanguageId == 0 || !Utilities.IsValidLanguageID(config.LanguageId))
            {
                throw new Exception(" Please Enter Valid Active Language Id. ");
            }

            if (!Utilities.IsvalidFileExtension(config))
            {
                throw new DataFormatException("Invalid File Extension ID.");
            }

            if (!this.IsValidExcludePathId(config))
            {
                throw new DataFormatException("Invalid Exclude Path ID.");
            }

            if (!Utilities.IsValidSiteId(config))
            {
                throw new DataFormatException("Invalid Site ID.");
            }

            if (this.CheckForDuplicateTaxonomyRuleName(config))
            {
                throw new DataFormatException("AliasRule Name Already Exists.");
            }

            if (this.CheckForDuplicateTaxonomyRule(config))
            {
                throw new DataFormatException("Cannot Create Duplicate Rule.");
            }

            return config;
        }

        /// <summary>
        /// Method to check the Validation on delete taxonomy rule.
        /// </summary>
        /// <param name="config">Object of AliasRuleData.</param>
        /// <returns>AliasRuleData Object.</returns>
        private AliasRuleData validateDelete(AliasRuleData config)
        {
            // Delete only requires admin permission; no field or duplicate checks run.
            if (!Utilities.HasAdminPermissions(this.ekRequestInformation))
            {
                throw new NotAthorizedException();
            }

            return config;
        }

        /// <summary>
        /// Method to check if the exclude path Id is valid or not.
        /// </summary>
        /// <param name="config">Object of AliasRuleData.</param>
        /// <returns>Boolean Value.</returns>
        private bool IsValidExcludePathId(AliasRuleData config)
        {
            // Rules whose Type is not Taxonomy skip every lookup and are reported valid.
            bool isValid = true;
            var taxonomyManager = ObjectFactory.GetTaxonomyManager(this.ekRequestInformation);
            if (config.Type == EkEnumeration.AliasRuleType.Taxonomy)
            {
               // A non-positive ExcludedPathId skips the lookup and keeps this new instance, so
               // "Invalid Exclude Path ID." is thrown only for a positive ID that the taxonomy
               // manager cannot find.
               TaxonomyData excludePath = new TaxonomyData();
                if (config.ExcludedPathId > 0)
                {
                    excludePath = taxonomyManager.GetItem(config.ExcludedPathId);
                    if (excludePath == null)
                    {
                        throw new DataFormatException("Invalid Exclude Path ID.");
                    }
                }

                TaxonomyData sourceId = new TaxonomyData();
                // SourceId 0 throws in the else branch, and any other value, including a negative
                // one, is looked up and throws if not found.
                if (config.SourceId != 0)
                {
                    sourceId = taxonomyManager.GetItem(config.SourceId);
                    if (sourceId == null)
                    {
                        throw new DataFormatException("Invalid Source ID.");
                    }
                }
                else
                {
                    throw new DataFormatException("Invalid Source ID.");
                }

                // The exclude path must contain the source path, compared in lower case; for
                // example, source "\Products" and exclude "\Products\Old" pass, while exclude
                // "\News" makes the rule invalid. If either Path is null or empty, the comparison
                // is skipped and the rule stays valid.
                if (sourceId != null && excludePath != null
                    && !string.IsNullOrEmpty(sourceId.Path) && !string.IsNullOrEmpty(excludePath.Path) && !excludePath.Path.ToString().ToLower().Contains(sourceId.Path.ToString().ToLower()))
                {
                    isValid = false;
                }
            }

            return isValid;
        }

        /// <summary>
        /// Method to check if the taxonomy rule is duplicate or not.
        /// </summary>
        /// <param name="config">Object of AliasRuleData.</param>
        /// <returns>Boolean Value.</returns>
        private bool CheckForDuplicateTaxonomyRule(AliasRuleData config)
        {
            bool isDuplicate = false;
            var aliasRuleManager = ObjectFactory.GetAliasRuleManager(this.ekRequestInformation);
            var criteria = new AliasRuleCriteria();
            var criteriaFilterGroup = new CriteriaFilterGroup<AliasRuleProperty>();

            // Id 0 marks a rule not yet saved, and a nonzero Id keeps the rule being edited out of
            // its own duplicate search.
            if (config.Id != 0)
            {
                criteriaFilterGroup.AddFilter(AliasRuleProperty.Id, CriteriaFilterOperator.NotEqualTo, config.Id);
            }

            // The rule counts as a duplicate when GetList returns any rule for these filters on
            // type, file extension, language, source, site and page type, with PageTypeId already
            // changed from Default to ID.
            criteriaFilterGroup.AddFilter(AliasRuleProperty.Type, CriteriaFilterOperator.EqualTo, config.Type);
            criteriaFilterGroup.AddFilter(AliasRuleProperty.FileExtensionId, CriteriaFilterOperator.EqualTo, config.FileExtensionId);

            // LanguageId -1 adds no language filter, so rules in every language are compared.
            if (config.LanguageId != -1)
            {
                criteriaFilterGroup.AddFilter(AliasRuleProperty.LanguageId, CriteriaFilterOperator.EqualTo, config.LanguageId);
            }

            criteriaFilterGroup.AddFilter(AliasRuleProperty.SourceId, CriteriaFilterOperator.EqualTo, config.SourceId);
            criteriaFilterGroup.AddFilter(AliasRuleProperty.SiteId, CriteriaFilterOperator.EqualTo, config.SiteId);
            criteriaFilterGroup.AddFilter(AliasRuleProperty.PageTypeId, CriteriaFilterOperator.EqualTo, config.PageTypeId);
            criteria.FilterGroups.Add(criteriaFilterGroup);

            // A null or empty result means no duplicate was found.
            var rules = aliasRuleManager.GetList(criteria);
            if (rules != null && rules.Any())
            {
                isDuplicate = true;
            }

            return isDuplicate;
        }

        /// <summary>
        /// Method to check if the taxonomy rule name is duplicate or not.
        /// </summary>
        /// <param name="config">Object of AliasRuleData.</param>
        /// <returns>Boolean Value.</returns>
        private bool CheckForDuplicateTaxonomyRuleName(AliasRuleData config)
        {
            bool isDuplicate = false;
            var aliasRuleManager = ObjectFactory.GetAliasRuleManager(this.ekRequestInformation);
            var criteria = new AliasRuleCriteria();
            var criteriaFilterGroup = new CriteriaFilterGroup<AliasRuleProperty>();

            // Names are compared within the same type, language and site only, so the same name
            // may be reused on another site or in another language.
            criteriaFilterGroup.AddFilter(AliasRuleProperty.Name, CriteriaFilterOperator.EqualTo, config.Name);

            if (config.Id != 0)
            {
                criteriaFilterGroup.AddFilter(AliasRuleProperty.Id, CriteriaFilterOperator.NotEqualTo, config.Id);
            }

            criteriaFilterGroup.AddFilter(AliasRuleProperty.Type, CriteriaFilterOperator.EqualTo, config.Type);
            if (config.LanguageId != -1)
            {
                criteriaFilterGroup.AddFilter(AliasRuleProperty.LanguageId, CriteriaFilterOperator.EqualTo, config.LanguageId);
            }

            criteriaFilterGroup.AddFilter(AliasRuleProperty.SiteId, CriteriaFilterOperator.EqualTo, config.SiteId);

            criteria.FilterGroups.Add(criteriaFilterGroup);

            var rules = aliasRuleManager.GetList(criteria);
            if (rules != null && rules.Any())
            {
                isDuplicate = true;
            }

            return isDuplicate;
        }
    }
}
