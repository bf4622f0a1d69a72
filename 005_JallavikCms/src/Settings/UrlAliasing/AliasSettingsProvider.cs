/*
 * Reads and writes URL aliasing settings, stored as named string values per site, with site 0 as
 * the base layer. All setting writes go through the single-setting Update, which validates the
 * value, calls every UrlAliasing strategy before and after, writes through the DAL and drops the
 * site's cache entry. The AliasSettings overload compares against the merged current settings and
 * sends only changed properties down that path. File-extension methods pass straight through to
 * the DAL.
 */
namespace Jallavik.Cms.Settings.UrlAliasing
{
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Interfaces.Context;
    using Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing;
    using Jallavik.Cms.Settings.UrlAliasing.Dal;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using Jallavik.Cms.Site;
    using Jallavik.Cms.User;
    using System.Collections.Generic;
    using System.Web;

    using Jallavik.Cms;
    using Jallavik.Cms.DataIO;

    public class AliasSettingsProvider : CmsBusinessObject, IAliasSettingsManager
    {
        #region Private Members

        private AliasSettingsDal _aliasSettingsDal;
        private static List<UrlAliasingStrategy> _strategies;
        private Jallavik.Cms.Caching.ICacheManager _cacheManager;

        /// <summary>
        /// Fetched from ObjectFactory on first use and kept for the rest of the instance's life.
        /// </summary>
        private Jallavik.Cms.Caching.ICacheManager CacheService
        {
            get { return this._cacheManager ?? (this._cacheManager = ObjectFactory.GetCacheManager()); }
        }

        #endregion

        #region Constructors

        private AliasSettingsProvider()
        {

        }

        public AliasSettingsProvider(EkRequestInformation requestInformation)
            : base(requestInformation)
        {

        }
        #endregion

        #region Private Methods

        private AliasSettingsDal AliasSettingsDal
        {
            get
            {
                if (_aliasSettingsDal == null)
                {
                    _aliasSettingsDal = new AliasSettingsDal(this.RequestInformation);
                }
                return (_aliasSettingsDal);
            }
        }

        /// <summary>
        /// Static and filled on first access, so every settings provider shares one strategy list
        /// for the life of the process.
        /// </summary>
        private static List<UrlAliasingStrategy> Strategies
        {
            get
            {
                if (_strategies == null)
                {
                    _strategies = ObjectFactory.GetStrategyList<UrlAliasingStrategy>("UrlAliasing");
                }

                return _strategies;
            }
        }

        #endregion

        #region IAliasSettingsManager Members
        public void Update(AliasSettingName settingName, bool settingValue, long siteID)
        {
            // Booleans are stored as strings: true becomes "1" and false becomes "0".
            this.Update(settingName, settingValue ? "1" : "0", siteID);
        }

        public void Update(AliasSettingName settingName, string settingValue, long siteID)
        {
            // The validator's result replaces the value, so the hooks and the DAL all receive the
            // validated string, not the caller's.
            settingValue = ObjectFactory.GetSettingValidator(this.RequestInformation).validate(settingName, settingValue, EkEnumeration.CRUDMode.Update, siteID);
            OnBeforeUpdateSetting(settingName, settingValue, siteID);
            this.AliasSettingsDal.SetSetting(settingName.ToString(), settingValue, siteID);
            // The key includes the request's content language, so only the entry for the current
            // language and site is dropped. For example, content language 1033 and site 5 give
            // "urlAliasSettings::lang:1033:id:5".
            string cacheKey = this.GetCacheKey(siteID);
            this.CacheService.Invalidate(cacheKey);
            OnAfterUpdateSetting(settingName, settingValue, siteID);
        }

        public AliasSettings Update(AliasSettings settings)
        {
            // The baseline is the merged view from Get(siteID): site-0 values first, then the
            // site's own.
            AliasSettings previousSettings = this.Get(settings.SiteID);
            settings = ObjectFactory.GetSettingValidator(this.RequestInformation).validate(previousSettings, settings, EkEnumeration.CRUDMode.Update, settings.SiteID);

            // Each changed property goes through the single-setting Update, so it is validated
            // again and gets its own hooks and cache invalidation. Comparison is against merged
            // values, so a property equal to the inherited site-0 value is not written for the
            // site.
            if (previousSettings.DefaultReplacementCharacter != settings.DefaultReplacementCharacter)
            {
                Update(AliasSettingName.DefaultReplacementCharacter, settings.DefaultReplacementCharacter, settings.SiteID);
            }
            if (previousSettings.IsAliasFallbackEnabled != settings.IsAliasFallbackEnabled)
            {
                Update(AliasSettingName.IsAliasFallbackEnabled, settings.IsAliasFallbackEnabled, settings.SiteID);
            }
            if (previousSettings.IsAliasingEnabled != settings.IsAliasingEnabled)
            {
                Update(AliasSettingName.IsAliasingEnabled, settings.IsAliasingEnabled, settings.SiteID);
            }
            if (previousSettings.IsFolderAliasingEnabled != settings.IsFolderAliasingEnabled)
            {
                Update(AliasSettingName.IsFolderAliasingEnabled, settings.IsFolderAliasingEnabled, settings.SiteID);
            }
            if (previousSettings.IsGroupAliasingEnabled != settings.IsGroupAliasingEnabled)
            {
                Update(AliasSettingName.IsGroupAliasingEnabled, settings.IsGroupAliasingEnabled, settings.SiteID);
            }
            if (previousSettings.IsManualAliasingEnabled != settings.IsManualAliasingEnabled)
            {
                Update(AliasSettingName.IsManualAliasingEnabled, settings.IsManualAliasingEnabled, settings.SiteID);
            }
            if (previousSettings.IsRegExAliasingEnabled != settings.IsRegExAliasingEnabled)
            {
                Update(AliasSettingName.IsRegExAliasingEnabled, settings.IsRegExAliasingEnabled, settings.SiteID);
            }
            if (previousSettings.IsTaxonomyAliasingEnabled != settings.IsTaxonomyAliasingEnabled)
            {
                Update(AliasSettingName.IsTaxonomyAliasingEnabled, settings.IsTaxonomyAliasingEnabled, settings.SiteID);
            }
            if (previousSettings.IsURLRedirectEnabled != settings.IsURLRedirectEnabled)
            {
                Update(AliasSettingName.IsURLRedirectEnabled, settings.IsURLRedirectEnabled, settings.SiteID);
            }
            if (previousSettings.IsUserAliasingEnabled != settings.IsUserAliasingEnabled)
            {
                Update(AliasSettingName.IsUserAliasingEnabled, settings.IsUserAliasingEnabled, settings.SiteID);
            }
            if (previousSettings.OverrideTemplate != settings.OverrideTemplate)
            {
                Update(AliasSettingName.OverrideTemplate, settings.OverrideTemplate, settings.SiteID);
            }
            if (previousSettings.QueryStringAction != settings.QueryStringAction)
            {
                Update(AliasSettingName.QueryStringAction, settings.QueryStringAction.GetHashCode().ToString(), settings.SiteID);
            }

            // Returns the validated object, not a fresh read from storage.
            return settings;
        }

        /// <summary>
        /// Reads one raw value for that site straight from the DAL, with no merge with site 0 and
        /// no cache lookup.
        /// </summary>
        public string Get(AliasSettingName settingName, long siteID)
        {
            return this.AliasSettingsDal.GetSetting(settingName.ToString(), siteID);
        }

        public AliasSettings Get(long siteID)
        {

            AliasSettings settings = new AliasSettings();

            // Site 0 is read first, then the site's own settings are read into the same object, so
            // site values are applied after the defaults. A siteID of 0 reads the same layer
            // twice.
            settings = AliasSettingsDal.GetSettings(0, settings);
            settings = AliasSettingsDal.GetSettings(siteID, settings);

            return settings;
        }

        public AliasSettings Get()
        {
            AliasSettings settings = new AliasSettings();
            // Returns only the site-0 layer.
            return AliasSettingsDal.GetSettings(0, settings);
        }

        /// <summary>
        /// Passes the caller's segment key straight to the cache manager.
        /// </summary>
        public void ClearCache(string segmentkey)
        {
            this.CacheService.InvalidateCacheSegment(segmentkey);
        }
        #endregion
        private string GetCacheKey(long id)
        {
            return "urlAliasSettings::lang:" + this.RequestInformation.ContentLanguage + ":id:" + id;
        }

        /// <summary>
        /// This and the other extension methods call the DAL directly; no strategy hooks or cache
        /// invalidation are involved.
        /// </summary>
        public FileExtension AddFileExtension(FileExtension extension)
        {
            return AliasSettingsDal.AddFileExtension(extension);
        }

        public void DeleteExtension(long extensionId)
        {
            AliasSettingsDal.DeleteExtension(extensionId);
        }

        public FileExtension GetExtension(long extensionId)
        {
            return AliasSettingsDal.GetFileExtension(extensionId);
        }

        public List<FileExtension> GetAllExtensions()
        {
            return this.GetAllExtensions(0);
        }

        public List<FileExtension> GetAllExtensions(long siteId)
        {
            return this.AliasSettingsDal.GetFileExtensions();
        }

        public List<string> GetAllExtensionsOnly()
        {
            return this.GetAllExtensionsOnly(0);
        }

        public List<string> GetAllExtensionsOnly(long siteId)
        {
            return this.AliasSettingsDal.GetFileExtensionsOnly();
        }

        #region Events

        /// <summary>
        /// Both hooks receive the already-validated value. An exception from the before-hook
        /// propagates out of Update before the DAL write.
        /// </summary>
        private void OnBeforeUpdateSetting(AliasSettingName settingName, string settingValue, long siteID)
        {
            foreach (var strategy in AliasSettingsProvider.Strategies)
            {
                strategy.OnBeforeUpdateSetting(settingName, settingValue, siteID, new CmsEventArgs());
            }
        }

        private void OnAfterUpdateSetting(AliasSettingName settingName, string settingValue, long siteID)
        {
            foreach (var strategy in AliasSettingsProvider.Strategies)
            {
                strategy.OnAfterUpdateSetting(settingName, settingValue, siteID, new CmsEventArgs());
            }
        }
        #endregion
    }
}
