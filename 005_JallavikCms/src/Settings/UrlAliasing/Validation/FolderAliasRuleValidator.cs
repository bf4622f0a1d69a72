/*
 * Checks a folder alias rule before it is created, read, updated or deleted, and fills in some of
 * its fields along the way. The public validate entry first stores the request context in a field
 * that every private helper reads. It then rejects the call if aliasing or folder aliasing is off,
 * or if a site-scoped rule lacks a multi-site licence, and finally dispatches on the CRUD mode.
 * Create and update run one shared sequence: permission, required name, root-folder guards and
 * defaults, then folder lookups that can rewrite SiteId before the site and duplicate checks run.
 * Each failure throws an exception, and a rule that passes is returned.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.DataIO.LicenseManager ;
using Jallavik.Cms.Organization;
using Jallavik.Cms.Settings;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.Settings.UrlAliasing.Exceptions;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using Jallavik.Cms.Instrumentation;
namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    class FolderAliasRuleValidator:IAliasRuleValidator
    {
        /// <summary>
        /// Request context for the current call. Every validate call overwrites it, and all helpers
        /// read it, so the helpers only work after validate has run on this instance.
        /// </summary>
        EkRequestInformation ekRequestInformation;
        /// <summary>
        /// Passes null, so the full overload falls back to the provider's current request.
        /// </summary>
        public AliasRuleData validate(AliasRuleData oldconfig, AliasRuleData newconfig, EkEnumeration.CRUDMode mode)
        {
            return validate(oldconfig, newconfig, mode, null);
        }
        public AliasRuleData validate(AliasRuleData oldConfig, AliasRuleData config, EkEnumeration.CRUDMode mode, EkRequestInformation requestInformation = null)
        {
            // Request information should always be passed as a parameter
            this.ekRequestInformation = requestInformation ?? ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            // Settings are looked up by the rule's SiteId as the caller sent it, before
            // IsValidExcludePathId can rewrite that value.
            AliasSettings alias_settings = ObjectFactory.GetAliasSettingsManager(ekRequestInformation).Get(config.SiteId);
            if (!Utilities.isAliasingEnabled(ekRequestInformation))
            {
                throw new FeatureDisabledException("Aliasing is not enabled");
            }
            if (!alias_settings.IsFolderAliasingEnabled)
            {
                throw new FeatureDisabledException("Folder aliasing is not enabled");
            }
            // A SiteId above zero marks a site-scoped rule; zero or below skips the licence check.
            if (config.SiteId > 0 && Utilities.IsMultiSiteLicensed(ekRequestInformation) == false)
            {
                throw new LicenseViolationException("A MultiSite license key is required for this operation");
            }

            // A mode outside the four cases falls through, and the rule is returned unchanged.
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
        /// <summary>
        /// Order matters here: IsValidExcludePathId may overwrite SiteId from the source folder.
        /// The site check and the name duplicate check that follow it therefore see the derived
        /// site, not the one the caller sent.
        /// </summary>
        private AliasRuleData validateCreate(AliasRuleData config)
        {
            if (Utilities.HasAdminPermissions(ekRequestInformation) == false)
            {
                throw new NotAthorizedException();
            }
            if (string.IsNullOrEmpty(config.Name))
            {
                throw new DataFormatException("Name is Required.");
            }

            // If path is root, don't allow rule (applies to multi-site and single sites environment)
            if (config.SourceId == 0)
            {
                throw new Exception(" Aliasing rule for root folder is not allowed. ");
            }

            // If path is root for multi-site, don't allow rule
            if (config.SiteId > 0 && config.SiteId == config.SourceId)
            {
                throw new Exception("  Aliasing rule for multi site root folder is not allowed. ");
            }

            // A rule left at NoRule is saved with AssetId as its page naming type.
            if (config.PageTypeId == EkEnumeration.AutoAliasNameType.NoRule)
            {
                config.PageTypeId = EkEnumeration.AutoAliasNameType.AssetId;
            }
            // Because this is forced to -1, the duplicate checks below never add a language
            // filter, so duplicates are matched across all languages.
            config.LanguageId = -1;
           
            if (!Utilities.IsvalidFileExtension(config, ekRequestInformation))
            {
                throw new DataFormatException("Invalid File Extension ID.");
            }

            // Besides judging the excluded folder, this call loads the source folder and sets
            // SiteId. For a missing or domain source folder it throws on its own rather than
            // returning false.
            if (!IsValidExcludePathId(config))
            {
                throw new DataFormatException("Invalid Exclude Path ID.");
            }
            if (!Utilities.IsValidSiteId(config, ekRequestInformation))
            {
                throw new DataFormatException("Invalid Site ID.");
            }
            // The name is checked before the rule contents, so a rule that clashes on both reports
            // the name.
            if (CheckForDuplicateFolderRuleName(config))
            {
                throw new DataFormatException("AliasRule Name Already Exists.");
            }
            if (CheckForDuplicateFolderRule(config))
            {
                throw new DataFormatException("Cannot Create Duplicate Rule.");
            }
            return config;
        }
        private AliasRuleData validateRead(AliasRuleData config)
        {
            // Any one of admin, author or view rights is enough to read a rule.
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
        /// Runs the same sequence as validateCreate. The duplicate checks exclude the rule's own
        /// Id, so saving an unchanged rule does not clash with itself.
        /// </summary>
        private AliasRuleData validateUpdate(AliasRuleData oldConfig, AliasRuleData config)
        {
            if (Utilities.HasAdminPermissions(ekRequestInformation) == false)
            {
                throw new NotAthorizedException();
            }
            if (string.IsNullOrEmpty(config.Name))
            {
                throw new DataFormatException("Name is Required.");
            }


            // If path is root, don't allow rule (applies to multi-site and single sites environment)
            if (config.SourceId == 0 )
            {
                throw new Exception(" Aliasing rule for root folder is not allowed. ");
            }

            // If path is root for multi-site, don't allow rule
            if (config.SiteId > 0 && config.SiteId == config.SourceId)
            {
                throw new Exception("  Aliasing rule for multi site root folder is not allowed. ");
            }

            if (config.PageTypeId == EkEnumeration.AutoAliasNameType.NoRule)
            {
                config.PageTypeId = EkEnumeration.AutoAliasNameType.AssetId;
            }
            config.LanguageId = -1;
            if (!Utilities.IsvalidFileExtension(config, ekRequestInformation))
            {
                throw new DataFormatException("Invalid File Extension ID.");
            }

            if (!IsValidExcludePathId(config))
            {
                throw new DataFormatException("Invalid Exclude Path ID.");
            }
            if (!Utilities.IsValidSiteId(config, ekRequestInformation))
            {
                throw new DataFormatException("Invalid Site ID.");
            }
            if (CheckForDuplicateFolderRuleName(config))
            {
                throw new DataFormatException("AliasRule Name Already Exists.");
            }
            if (CheckForDuplicateFolderRule(config))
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
        /// Returns true for rule types other than Folder without any lookup. For folder rules it
        /// throws on a missing excluded folder, a zero or missing source folder, or a domain source
        /// folder.
        /// </summary>
        private bool IsValidExcludePathId(AliasRuleData config)
        {
            bool isValid = true;
            IFolderManager folderManager = ObjectFactory.GetFolder(ekRequestInformation);
            if (config.Type == EkEnumeration.AliasRuleType.Folder)
            {

                // Stays a blank FolderData when ExcludedPathId is zero or less, since no excluded
                // folder is fetched then.
                FolderData folderdata = new FolderData();
                if (config.ExcludedPathId > 0)
                {
                    folderdata = folderManager.GetItem(config.ExcludedPathId, false);
                    if (folderdata == null)
                    {
                        throw new DataFormatException("Invalid Exclude Path ID.");
                    }
                }

                { 
                    //Get the folderdata using SourceId
                    FolderData foldData = new FolderData();
                    if (config.SourceId != 0)
                    {
                   
                        foldData = folderManager.GetItem(config.SourceId, false);

                        //Source Id Does not exists raise an exception
                        if (foldData == null)
                        {
                        
                            throw new DataFormatException("Invalid Source ID.");

                        }

                        //If Domain folder Aliasing rule not allowed , Hence raise an exception
                        if (foldData.IsDomainFolder == true)
                        {
                            // This also catches a site root when the caller's SiteId was 0, a case
                            // the earlier SiteId == SourceId guard in the callers does not cover.
                            throw new DataFormatException("Aliasing Rule For Multi-site Root Folder Is Not Allowed.");
                        }else
                        {
                            // SiteId is replaced by the site that owns the source folder, or by 0
                            // if none is found (see GetSiteId).
                            long SiteId = GetSiteId(foldData);
                            config.SiteId =  SiteId;
                        }

                    }
                    else
                    {
                   
                        throw new DataFormatException("Invalid Source ID.");

                    }
                    //Excluded Path combination cannot be part of the Source path
                    if (folderdata != null && foldData != null && !string.IsNullOrEmpty(foldData.NameWithPath) && !string.IsNullOrEmpty(folderdata.NameWithPath) && !folderdata.NameWithPath.ToString().ToLower().Contains(foldData.NameWithPath.ToString().ToLower()))
                    {

                    // Reached only when both paths are non-empty and the excluded path does not
                    // contain the source path, ignoring case. For example, source Products/ with
                    // excluded Products/Shoes/ passes, while excluded Blog/ fails. The test is a
                    // substring match anywhere in the path, not a prefix match.
                    isValid = false;
               
                    }
                    
                }
            }
            return isValid;
        }

        /// <summary>
        /// A duplicate is another rule of the same type with the same source folder, file extension
        /// and page naming type. Any match counts, and a null result list is treated as no match.
        /// </summary>
        private bool CheckForDuplicateFolderRule(AliasRuleData config)
        {
            bool IsDuplicate = false;
            IAliasRuleManager aliasRuleManager = ObjectFactory.GetAliasRuleManager(ekRequestInformation);
            AliasRuleCriteria aliasRuleCriteria = new AliasRuleCriteria();
            CriteriaFilterGroup<AliasRuleProperty> filterGroup = new CriteriaFilterGroup<AliasRuleProperty>();
            // Excluding the rule's own Id lets an update pass. On create the Id is 0, so no rule
            // is excluded.
            if (config.Id != 0)
            {
                filterGroup.AddFilter(AliasRuleProperty.Id, CriteriaFilterOperator.NotEqualTo, config.Id);
            }
            filterGroup.AddFilter(AliasRuleProperty.Type, CriteriaFilterOperator.EqualTo, config.Type);
            // Both callers set LanguageId to -1 beforehand, so this filter is skipped on those
            // paths.
            if(config.LanguageId != -1)
            {
                filterGroup.AddFilter( AliasRuleProperty.LanguageId, CriteriaFilterOperator.EqualTo, config.LanguageId);
            }
            filterGroup.AddFilter(AliasRuleProperty.FileExtensionId, CriteriaFilterOperator.EqualTo, config.FileExtensionId);
            filterGroup.AddFilter(AliasRuleProperty.SourceId, CriteriaFilterOperator.EqualTo, config.SourceId);
            filterGroup.AddFilter(AliasRuleProperty.PageTypeId, CriteriaFilterOperator.EqualTo, config.PageTypeId);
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
        /// Rule names must be unique among rules of the same type on the same SiteId, which by now
        /// may have been derived from the source folder. The Id exclusion lets a rule keep its own
        /// name on update.
        /// </summary>
        private bool CheckForDuplicateFolderRuleName(AliasRuleData config)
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
            if (config.LanguageId != -1)
            {
                filterGroup.AddFilter(AliasRuleProperty.LanguageId, CriteriaFilterOperator.EqualTo, config.LanguageId);
            }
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
        /// Finds the site root from the first segment of the folder's path. For example,
        /// NameWithPath Site1/News/ splits to Site1, the lookup is for Site1/, and that folder's Id
        /// is returned only if it is a domain folder. Any other outcome gives 0, including a null
        /// folder or the path /.
        /// </summary>
        private long GetSiteId(FolderData folderdata)
        {

            long SiteId = 0;
            IFolderManager folderManager = ObjectFactory.GetFolder(ekRequestInformation);
            if (folderdata != null)
            {
                if (folderdata.NameWithPath.ToString().ToLower() != "/")
                {
                    FolderCriteria folderCriteria = new FolderCriteria();
                    folderCriteria.AddFilter(FolderProperty.NameWithPath, CriteriaFilterOperator.EqualTo, folderdata.NameWithPath.Split(new char[] { '/' })[0].ToString() + "/");
                    List<FolderData> folderDataList = folderManager.GetList(folderCriteria);

                    // Only the first folder returned is inspected.
                    if (folderDataList != null && folderDataList.Any())
                    {
                        if (folderDataList[0].IsDomainFolder)
                        {
                            SiteId = folderDataList[0].Id;
                        }

                    }
                }
            }
            return SiteId;

        }
    }
}
