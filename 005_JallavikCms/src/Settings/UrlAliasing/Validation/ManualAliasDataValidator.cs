/*
 * Checks and normalises manually entered aliases before they are stored. validate checks the
 * feature flags and license, then dispatches on the CRUD mode. Create and update need author
 * permission and a non-empty alias, target and language. They rewrite the alias through
 * validateName, put a leading "?" on the query string, and reject an alias that already exists in
 * the same language and site. Create also first swaps invalid characters for the system
 * replacement character. Reads pass with no check. Deletes need admin or author permission.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Content;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.Settings.UrlAliasing.Exceptions;
using Jallavik.Cms;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    class ManualAliasDataValidator : IAliasDataValidator
    {
        private EkRequestInformation _requestInformation;
        /// <summary>
        /// Holds the site settings loaded by the latest validate call, so it is overwritten on
        /// every call.
        /// </summary>
        private AliasSettings settings;
        /// <summary>
        /// Built when the instance is created, from the provider's request context rather than the
        /// one passed to the constructor. It serves both site and system settings plus the
        /// extension list.
        /// </summary>
        private IAliasSettingsManager settingsManager = ObjectFactory.GetAliasSettingsManager(
            ObjectFactory.GetRequestInfoProvider().GetRequestInformation());

        /// <summary>
        /// Initializes a new instance of the ManualAliasDataValidator class
        /// </summary>
        /// <param name="requestInformation">Current request information instance</param>
        public ManualAliasDataValidator(EkRequestInformation requestInformation)
        {
            _requestInformation = requestInformation;
        }
        
        public AliasData validate(AliasData oldAlias, AliasData alias, EkEnumeration.CRUDMode mode)
        {
            // alias.SiteId is read before any check, so a null alias fails here.
            settings = settingsManager.Get(alias.SiteId);
            if (!Utilities.isAliasingEnabled()) { throw new FeatureDisabledException("Aliasing is not enabled"); }
            if (!settings.IsManualAliasingEnabled) { throw new FeatureDisabledException("Manual aliasing is not enabled"); }
            if (alias.SiteId > 0 && !Utilities.IsMultiSiteLicensed()) { throw new LicenseViolationException("A MultiSite license key is required for this operation"); }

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
            if (!Utilities.HasAuthorPermissions(_requestInformation)) { throw new NotAthorizedException(); }
            if (string.IsNullOrEmpty(alias.Alias)) { throw new DataFormatException("Alias is required"); }
            if (alias.TargetId == 0) { throw new DataFormatException("TargetId is required"); }
            if (alias.LanguageId == 0) { throw new DataFormatException("LangaugeId is required"); }
            // The parameterless Get returns system-wide settings. These, not the site settings,
            // supply the replacement character.
            AliasSettings settings = settingsManager.Get(); // always check system config settings for character replacement.
            
            // check for any invalid characters in the alias
            if (Utilities.HasInvalidCharacters(alias.Alias))
            {
                // With no replacement character set, invalid characters stay in the alias, and
                // validateName then rejects it with the "invalid characters" error.
                if (!string.IsNullOrEmpty(settings.DefaultReplacementCharacter))
                {
                    // Each invalid character is replaced on its own. For example, with "-" as the
                    // replacement, "a b" becomes "a-b" if space is in the invalid set.
                    string[] strAr = Utilities.InvalidCharacters().Select(c => c.ToString()).ToArray();
                    foreach (string s in strAr)
                    {
                        if (alias.Alias.Contains(s))
                        {
                            alias.Alias = alias.Alias.Replace(s, settings.DefaultReplacementCharacter);
                        }
                    }
                }
            }
            
            // check and add trailing slash if last characters are not '/'
            alias.Alias = validateName(alias.Alias);
            // check and add ? at the start of querystring
            if (!(string.IsNullOrEmpty(alias.QueryString)) && !(alias.QueryString.StartsWith("?")))
            {
                // For example, "id=5" becomes "?id=5". An empty or null query string is left as it
                // is.
                alias.QueryString = "?" + alias.QueryString;
            }
            // check for any duplicate aliases
            if (CheckForDuplicate(alias)) { throw new DataFormatException(new Guid("13d1acf3-9cbf-4d85-81fb-1aec4fb1f098"), "Cannot Create Duplicate Alias."); }
            return alias;

        }
        private AliasData validateRead(AliasData alias)
        {
            return alias; 
        }
        private AliasData validateUpdate(AliasData oldAlias, AliasData alias)
        {
            if (!Utilities.HasAuthorPermissions(_requestInformation)) { throw new NotAthorizedException(); }
            if (string.IsNullOrEmpty(alias.Alias)) { throw new DataFormatException("Alias is required"); }
            if (alias.TargetId == 0) { throw new DataFormatException("TargetId is required"); }
            if (alias.LanguageId == 0) { throw new DataFormatException("LangaugeId is required"); }
            // Unlike create, update does no character replacement, so any invalid character makes
            // validateName throw.
            alias.Alias = validateName(alias.Alias);
            if (!(string.IsNullOrEmpty(alias.QueryString)) && !(alias.QueryString.StartsWith("?")))
            {
                alias.QueryString = "?" + alias.QueryString;
            }
            // The alias's own Id is excluded inside CheckForDuplicate, so an update that keeps the
            // same name does not match itself.
            if (CheckForDuplicate(alias)) { throw new DataFormatException("Cannot Create Duplicate Alias."); }
            return alias;
        }
        private AliasData validateDelete(AliasData alias)
        {
            // Passes if the caller has either admin or author permission.
            if (!Utilities.HasAdminPermissions(_requestInformation) && 
                !Utilities.HasAuthorPermissions(_requestInformation))
            { throw new NotAthorizedException(); }
            return alias;
        }
        /// <summary>
        /// Returns true if any other stored alias has the same normalised name and language in the
        /// site that owns the target. An alias whose target is not under a domain folder is
        /// compared against site 0.
        /// </summary>
        private bool CheckForDuplicate(AliasData data)
        {
            bool result = false;
            AliasCriteria criteria = new AliasCriteria();
            criteria.AddFilter(AliasProperty.Alias, CriteriaFilterOperator.EqualTo, data.Alias);
            criteria.AddFilter(AliasProperty.Language, CriteriaFilterOperator.EqualTo, data.LanguageId);
            
            // The site is derived from the target's location, not from data.SiteId.
            long siteId = GetSiteId(data.TargetId, data.Type);
            if (siteId > 0) 
            {
                criteria.AddFilter(AliasProperty.SiteId, CriteriaFilterOperator.EqualTo, siteId); 
            }
            else
            {
                criteria.AddFilter(AliasProperty.SiteId, CriteriaFilterOperator.EqualTo, 0); 
            }
            // An Id of 0 marks a new alias, so nothing needs excluding.
            if (data.Id != 0) {
                criteria.AddFilter(AliasProperty.Id, CriteriaFilterOperator.NotEqualTo, data.Id); 
            }

            List<AliasData> aliasData = ObjectFactory.GetAliasManager(
                ObjectFactory.GetRequestInfoProvider().GetRequestInformation()).GetList(criteria);
            // A null or empty list both count as no duplicate.
            if (aliasData != null && aliasData.Any()) { result = true; }

            return result;
        }

        /// <summary>
        /// Finds the domain-folder site that holds a content item or folder by taking the first
        /// segment of its path. For example, "Site1/News/" gives "Site1/", which is looked up as a
        /// folder path. The folder's Id is returned only if it is a domain folder. Every other case
        /// yields 0, including a missing item, a root path "/", or a type other than Content or
        /// Folder.
        /// </summary>
        private long GetSiteId(long objectID, 
            EkEnumeration.AliasRuleType type = EkEnumeration.AliasRuleType.Content)
        {
            long siteId = 0;
            Jallavik.Cms.Organization.IFolderManager folder = ObjectFactory.GetFolder(
                ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            if (type == EkEnumeration.AliasRuleType.Content)
            {
                Jallavik.Cms.ContentData content = ObjectFactory.GetContent(
                    ObjectFactory.GetRequestInfoProvider().GetRequestInformation()).GetItem(objectID);
                // A path of exactly "/" means the item sits at the root, which is not inside any
                // site.
                if (content != null && content.Path.ToString().ToLower() != "/")
                {
                    FolderCriteria criteria = new FolderCriteria();
                    criteria.AddFilter(FolderProperty.FolderPath, CriteriaFilterOperator.EqualTo, 
                        content.Path.Split('/')[0].ToString() + "/");
                    List<Jallavik.Cms.FolderData> parent = folder.GetList(criteria);
                    if (parent != null && parent.Any() && parent[0].IsDomainFolder)
                    { siteId = parent[0].Id; }
                }
            }
            if (type == EkEnumeration.AliasRuleType.Folder)
            {
                Jallavik.Cms.FolderData fdata = folder.GetItem(objectID);
                if (fdata != null && fdata.NameWithPath.ToString().ToLower() != "/")
                {
                    FolderCriteria criteria = new FolderCriteria();
                    criteria.AddFilter(FolderProperty.FolderPath, CriteriaFilterOperator.EqualTo,
                       fdata.NameWithPath.Split('/')[0].ToString() + "/");
                    List<Jallavik.Cms.FolderData> parent = folder.GetList(criteria);
                    if (parent != null && parent.Any() && parent[0].IsDomainFolder)
                    { siteId = parent[0].Id; }
                }
            }

            return siteId;
        }

        /// <summary>
        /// Rejects or rewrites an alias name and returns the form to store. For example, "/about"
        /// is trimmed to "about" and gains a trailing slash, becoming "about/". "/docs/page.aspx"
        /// becomes "docs/page.aspx" and must have ".aspx" in the configured extension list.
        /// </summary>
        private string validateName(string aliasName)
        {
            // check for invalid characters
            if (Utilities.HasInvalidCharacters(aliasName)) 
            { throw new DataFormatException(new Guid("773be24d-040d-424d-8830-26f317c98859"), 
                "Alias contains invalid characters"); }

            // check for ending in a period(.)
            if (aliasName.EndsWith(".")) { throw new DataFormatException("Alias cannot end in period(.)"); }
            // check for consecutive periods(..)
            if (aliasName.IndexOf("..") > -1) { throw new DataFormatException("Alias name cannot contain consecutive periods(..)"); }

            // The period and ".." checks run before this trim, while the slash checks run after
            // it. All leading slashes go, so "///a" does not trigger the "//" error.
            aliasName = aliasName.TrimStart('/');
            // check for a missing trailing slash
            if (!aliasName.EndsWith("/") && 
                !aliasName.Contains("."))                    
            {
                // A name with a period anywhere is treated as having a file extension, so it gets
                // no slash added.
                aliasName = aliasName + "/";
            }
            // check for consecutive forward slashes
            if (aliasName.IndexOf("//") > -1)
            { throw new DataFormatException("Alias name cannot contain consecutive slashes(//)"); }

            // check for dos reserved words
            if (Utilities.HasDosReservedWords(aliasName)) 
            { throw new DataFormatException("Alias cannot contains reserved words"); }
            
            // check the extensions
            List<string> allExtns = settingsManager.GetAllExtensionsOnly();
            // A folder-style name counts as extension "/". That value must itself be in the
            // configured list, or every such alias is rejected.
            string extn = string.Empty;
            if (aliasName.EndsWith("/")) { extn = "/"; }
            else { extn = aliasName.Substring(aliasName.LastIndexOf('.')); }
            if (!allExtns.Contains(extn))
            { throw new DataFormatException("Alias extension is invalid"); }

            //check if the length is greater than 255
            if (aliasName.Length > 255)
            {
                // The limit applies to the final form, after a trailing slash may have been added.
                throw new DataFormatException("Alias cannot be longer than 255 characters");
            }

            return aliasName;
        }

    }
}
