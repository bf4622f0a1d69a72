/*
 * Caches per-site alias settings, single setting values and the list of allowed file extensions in
 * front of a settings service. Settings are keyed by GetCacheKey(siteID); single values add the
 * setting name to that key and carry the site key as a segment. File extension entries use their
 * own prefix with the fixed keys "All" and "ExtOnly" or with the extension id, and the add and
 * delete methods clear those keys before calling the service. ClearCache lets callers invalidate
 * any segment by name.
 */
namespace Jallavik.Cms.BusinessObjects.Caching.Settings.UrlAliasing
{
    using Jallavik.Cms.Settings.UrlAliasing;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using System.Collections.Generic;

    public class UrlAliasSettingsCache
        : CacheService<IAliasSettingsManager>, IAliasSettingsManager
    {
        /// <summary>
        /// This prefix is kept apart from KeyPrefix so that extension keys and settings keys never
        /// share a prefix.
        /// </summary>
        private const string KeyPrefix_FileExtension = "AliasFileExtension:";

        public UrlAliasSettingsCache()
        {
        }

        public UrlAliasSettingsCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        public UrlAliasSettingsCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        {
        }

        protected override string KeyPrefix
        {
            get
            {
                return "urlAliasSettings:";
            }
        }

        public void Update(AliasSettingName settingName, string settingvalue, long siteID)
        {
            string key = this.GetCacheKey(siteID);

            // The key is cleared both before and after the service call, so an entry cached by a
            // read made while the update ran is dropped as well.
            base.CacheManager.Invalidate(key);
            base.Service.Update(settingName, settingvalue, siteID);
            base.CacheManager.Invalidate(key);
        }

        public AliasSettings Update(AliasSettings settings)
        {
            string key = this.GetCacheKey(settings.SiteID);

            base.CacheManager.Invalidate(key);
            settings = base.Service.Update(settings);
            base.CacheManager.Invalidate(key);
            return settings;
        }

        public string Get(AliasSettingName settingName, long siteID)
        {
            // For siteID 2 and a setting name shown as X, the key is GetCacheKey(2) +
            // ":AliasSettingName:X".
            string key = this.GetCacheKey(siteID) + ":AliasSettingName:" + settingName;
            string siteKey = this.GetCacheKey(siteID);

            string value = base[key] as string;
            // An empty string counts as a miss just as null does, so a setting whose value is
            // empty is fetched from the service on every call.
            if (string.IsNullOrEmpty(value))
            {
                value = base.Service.Get(settingName, siteID);
                string[] segmentkeys = new string[] { "Segment:Jallavik", "Segment:Jallavik:UrlAliasing", siteKey };
                base.CacheItem(key, value, segmentkeys);
            }

            return value;
        }

        public AliasSettings Get(long siteID)
        {
            string key = this.GetCacheKey(siteID);
            AliasSettings settings = base.CacheManager.Get(key, false) as AliasSettings;
            if (null == settings)
            {
                settings = base.Service.Get(siteID);
                string[] segmentkeys = new string[] { "Segment:Jallavik", "Segment:Jallavik:UrlAliasing" };
                base.CacheItem(key, settings, segmentkeys);
            }

            return settings;
        }

        public AliasSettings Get()
        {
            // This uses the same key as Get(0), so the two overloads share one entry.
            string key = this.GetCacheKey(0);
            AliasSettings settings = base.CacheManager.Get(key, false) as AliasSettings;
            if (null == settings)
            {
                settings = base.Service.Get(0);
                string[] segmentkeys = new string[] { "Segment:Jallavik", "Segment:Jallavik:UrlAliasing" };
                base.CacheItem(key, settings, segmentkeys);
            }

            return settings;
        }

        public FileExtension AddFileExtension(FileExtension extension)
        {
            // Clears the list entries that GetAllExtensions and GetAllExtensionsOnly read.
            string key = KeyPrefix_FileExtension + "All";
            base.CacheManager.Invalidate(key);
            base.CacheManager.Invalidate(KeyPrefix_FileExtension + "ExtOnly");
            return base.Service.AddFileExtension(extension);
        }

        public void DeleteExtension(long extensionId)
        {
            string key = KeyPrefix_FileExtension + "All";
            base.CacheManager.Invalidate(key);
            base.CacheManager.Invalidate(KeyPrefix_FileExtension + "ExtOnly");
            // The per-id entry that GetExtension reads is cleared too, along with both lists.
            base.CacheManager.Invalidate(KeyPrefix_FileExtension + extensionId.ToString());
            base.Service.DeleteExtension(extensionId);
        }

        public FileExtension GetExtension(long extensionId)
        {
            string key = KeyPrefix_FileExtension + extensionId.ToString();
            FileExtension extension = base[key] as FileExtension;
            if (null == extension)
            {
                extension = base.Service.GetExtension(extensionId);
                base.CacheItem(key, extension);
            }

            return extension;
        }

        public List<FileExtension> GetAllExtensions(long siteId)
        {
            // The key has no site id, so one entry is returned for every siteId until
            // AddFileExtension or DeleteExtension clears it.
            string key = KeyPrefix_FileExtension + "All";
            List<FileExtension> extensions = base[key] as List<FileExtension>;
            if (null == extensions)
            {
                extensions = base.Service.GetAllExtensions(siteId);
                base.CacheItem(key, extensions);
            }

            return extensions;
        }

        public List<string> GetAllExtensionsOnly(long siteId)
        {
            string key = KeyPrefix_FileExtension + "ExtOnly";
            List<string> extensions = base[key] as List<string>;
            if (null == extensions)
            {
                extensions = base.Service.GetAllExtensionsOnly(siteId);
                base.CacheItem(key, extensions);
            }

            // A copy is returned, so a caller that changes the list leaves the cached one as it
            // is.
            return new List<string>(extensions);
        }

        public List<FileExtension> GetAllExtensions()
        {
            return this.GetAllExtensions(0);
        }

        public List<string> GetAllExtensionsOnly()
        {
            return this.GetAllExtensionsOnly(0);
        }

        /// <summary>
        /// Any segment name is passed through, such as Segment:Jallavik:UrlAliasing or a site key
        /// that Get uses as a segment.
        /// </summary>
        public void ClearCache(string segmentkey)
        {
            this.InvalidateCacheSegment(segmentkey);
        }
    }
}
