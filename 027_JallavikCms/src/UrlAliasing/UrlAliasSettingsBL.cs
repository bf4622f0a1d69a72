/*
 * Holds URL aliasing configuration as static typed properties over one shared name-to-string
 * dictionary that UrlAliasSettingsDal.GetAll loads in full on first read. Getters read that
 * dictionary through GetFromCache and parse booleans and integers from the stored strings. Setters
 * share one order: compare with the current value, call OnBeforeUpdateSettings, write the string
 * form through UrlAliasSettingsDal.SetSetting, then OnAfterUpdateSettings. Each write calls
 * RefreshCache, which drops and reloads the dictionary, drops the derived page extension list and
 * clears the non-alias cache in UrlAliasCache. All of this state is static, so every caller in the
 * process shares it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Security.Cryptography;
using Jallavik.Cms.UrlAliasing;
using Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.UrlAliasing
{
    internal class UrlAliasSettingsBL
    {
        private static readonly object _PadLock = new object();
        /// <summary>
        /// Stays null until Strategies is first read, then holds the list for the life of the
        /// process.
        /// </summary>
        private static List<UrlAliasingStrategy> _strategies = null;

        /// <summary>
        /// Asks ObjectFactory for the strategies registered under "UrlAliasing" on first access and
        /// returns that same list on later reads.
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
        public static bool IsManualAliasingEnabled
        {
            get { return GetBooleanValue("EnableManualAlias"); }
            // Reading the property first means an unchanged value skips the database write and the
            // cache reload that SetBooleanValue would trigger.
            set
            {
                if (IsManualAliasingEnabled != value)
                {
                    // The hooks run in a fixed order around the write: the before hook sees the
                    // old stored value and the after hook runs once the settings dictionary holds
                    // the new one.
                    OnBeforeUpdateSettings("EnableManualAlias", value);
                    SetBooleanValue("EnableManualAlias", value);
                    OnAfterUpdateSettings("EnableManualAlias", value);
                }
            }
        }

        public static bool IsAutoAliasingEnabled
        {
            get { return GetBooleanValue("EnableAutoAlias"); }
            set
            {
                if (IsAutoAliasingEnabled != value)
                {
                    OnBeforeUpdateSettings("EnableAutoAlias", value);
                    SetBooleanValue("EnableAutoAlias", value);
                    OnAfterUpdateSettings("EnableAutoAlias", value);
                }
            }
        }

        public static bool IsRegExAliasingEnabled
        {
            get { return GetBooleanValue("EnableRegExAlias"); }
            set
            {
                if (IsRegExAliasingEnabled != value)
                {
                    OnBeforeUpdateSettings("EnableRegExAlias", value);
                    SetBooleanValue("EnableRegExAlias", value);
                    OnAfterUpdateSettings("EnableRegExAlias", value);
                }
            }
        }

        public static bool EnabledTracing
        {
            get { return GetBooleanValue("EnableTracing"); }
            set
            {
                if (EnabledTracing != value)
                {
                    OnBeforeUpdateSettings("EnableTracing", value);
                    SetBooleanValue("EnableTracing", value);
                    OnAfterUpdateSettings("EnableTracing", value);
                }
            }
        }

        public static bool EnableManualCaching
        {
            get { return GetBooleanValue("EnableManualCaching"); }
            set
            {
                if (EnableManualCaching != value)
                {
                    OnBeforeUpdateSettings("EnableManualCaching", value);
                    SetBooleanValue("EnableManualCaching", value);
                    OnAfterUpdateSettings("EnableManualCaching", value);
                }
            }
        }

        public static int ManualCacheSize
        {
            get { return GetIntegerValue("ManualCacheSize"); }
            set
            {
                // The raw value is compared here, but SetIntegerValue stores its absolute value.
                // With 30 stored, setting -30 passes this check and writes 30 again.
                if (ManualCacheSize != value)
                {
                    OnBeforeUpdateSettings("ManualCacheSize", value);
                    SetIntegerValue("ManualCacheSize", value);
                    OnAfterUpdateSettings("ManualCacheSize", value);
                }
            }
        }

        public static int ManualCacheDuration
        {
            get { return GetIntegerValue("ManualCacheDuration"); }
            set
            {
                // The sign is dropped before the comparison, so with 30 stored, setting -30
                // compares equal and nothing is written. Math.Abs throws OverflowException for
                // int.MinValue.
                value = Math.Abs(value);
                if (ManualCacheDuration != value)
                {
                    OnBeforeUpdateSettings("ManualCacheDuration", value);
                    SetIntegerValue("ManualCacheDuration", value);
                    OnAfterUpdateSettings("ManualCacheDuration", value);
                }
            }
        }

        public static bool EnableAutoCaching
        {
            get { return GetBooleanValue("EnableAutoCaching"); }
            set
            {
                if (EnableAutoCaching != value)
                {
                    OnBeforeUpdateSettings("EnableAutoCaching", value);
                    SetBooleanValue("EnableAutoCaching", value);
                    OnAfterUpdateSettings("EnableAutoCaching", value);
                }
            }
        }

        public static int AutoCacheSize
        {
            get { return GetIntegerValue("AutoCacheSize"); }
            set
            {
                if (AutoCacheSize != value)
                {
                    OnBeforeUpdateSettings("AutoCacheSize", value);
                    SetIntegerValue("AutoCacheSize", value);
                    OnAfterUpdateSettings("AutoCacheSize", value);
                }
            }
        }

        public static int AutoCacheDuration
        {
            get { return GetIntegerValue("AutoCacheDuration"); }
            set
            {
                if (AutoCacheDuration != value)
                {
                    OnBeforeUpdateSettings("AutoCacheDuration", value);
                    SetIntegerValue("AutoCacheDuration", value);
                    OnAfterUpdateSettings("AutoCacheDuration", value);
                }
            }
        }

        public static bool EnableRegExCaching
        {
            get { return GetBooleanValue("EnableRegExCaching"); }
            set
            {
                if (EnableRegExCaching != value)
                {
                    OnBeforeUpdateSettings("EnableRegExCaching", value);
                    SetBooleanValue("EnableRegExCaching", value);
                    OnAfterUpdateSettings("EnableRegExCaching", value);
                }
            }
        }

        public static int RegExCacheSize
        {
            get { return GetIntegerValue("RegExCacheSize"); }
            set
            {
                if (RegExCacheSize != value)
                {
                    OnBeforeUpdateSettings("RegExCacheSize", value);
                    SetIntegerValue("RegExCacheSize", value);
                    OnAfterUpdateSettings("RegExCacheSize", value);
                }
            }
        }

        public static int RegExCacheDuration
        {
            get { return GetIntegerValue("RegExCacheDuration"); }
            set
            {
                if (RegExCacheDuration != value)
                {
                    OnBeforeUpdateSettings("RegExCacheDuration", value);
                    SetIntegerValue("RegExCacheDuration", value);
                    OnAfterUpdateSettings("RegExCacheDuration", value);
                }
            }
        }

        public static string DefaultPage
        {
            get { return GetStringValue("DefaultPage"); }
            set
            {
                if (DefaultPage != value)
                {
                    OnBeforeUpdateSettings("DefaultPage", value);
                    SetStringValue("DefaultPage", value);
                    OnAfterUpdateSettings("DefaultPage", value);
                }
            }
        }

        public static string PageExtensions
        {
            get
            {
                return GetStringValue("PageExtensions");
            }
            set
            {

                // Null or empty input is rejected before the comparison, so it throws a
                // DataException even when the stored value is also empty.
                if (string.IsNullOrEmpty(value))
                {
                    throw new DataException(ErrorMessages.EmptyFileExtensionSettings);
                }
                // The whole string, including commas, goes to Utilities.IsValidExtension as a
                // single value before anything is stored.
                if (!Utilities.IsValidExtension(value))
                {
                    throw new DataException(ErrorMessages.InvalidExtensionCharacters);
                }
                // Changing this value also clears the cached PageExtensionList through
                // RefreshCache, so the next read of that list splits the new string.
                if (PageExtensions != value)
                {
                    OnBeforeUpdateSettings("PageExtensions", value);
                    SetStringValue("PageExtensions", value);
                    OnAfterUpdateSettings("PageExtensions", value);
                }
            }
        }

        public static bool OverrideTemplate
        {
            get { return GetBooleanValue("OverrideTemplate"); }
            set
            {
                if (OverrideTemplate !=value)
                {
                    OnBeforeUpdateSettings("OverrideTemplate", value);
                    SetBooleanValue("OverrideTemplate", value);
                    OnAfterUpdateSettings("OverrideTemplate", value);
                }
            }
        }

        public static EkEnumeration.QueryStringActionType QueryStringAction
        {
            get
            {
                // A stored value that does not parse reads as 0 before it is converted to the
                // enum.
                int value = GetIntegerValue("QueryStringAction");
                return Utilities.GetQueryStringType(value);
            }
            set
            {
                // The enum values are compared, and only then is the value converted to the
                // integer form that SetIntegerValue stores.
                if (QueryStringAction != value)
                {
                    var intValue = Utilities.GetQueryStringType(value);

                    OnBeforeUpdateSettings("QueryStringAction", intValue);
                    SetIntegerValue("QueryStringAction", intValue);
                    OnAfterUpdateSettings("QueryStringAction", intValue);
                }
            }
        }

        public static bool DisableLanguageAwareness
        {
            get { return GetBooleanValue("DisableLanguageAwareness"); }
            set
            {
                if (DisableLanguageAwareness != value)
                {
                    OnBeforeUpdateSettings("DisableLanguageAwareness", value);
                    SetBooleanValue("DisableLanguageAwareness", value);
                    OnAfterUpdateSettings("DisableLanguageAwareness", value);
                }
            }
        }

        public static bool EnableNonAliasCaching
        {
            get { return GetBooleanValue("EnableNonAliasCaching"); }
            set
            {
                if (EnableNonAliasCaching != value)
                {
                    OnBeforeUpdateSettings("EnableNonAliasCaching", value);
                    SetBooleanValue("EnableNonAliasCaching", value);
                    OnAfterUpdateSettings("EnableNonAliasCaching", value);
                }

            }
        }

        public static int NonAliasCacheSize
        {
            get { return GetIntegerValue("NonAliasCacheSize"); }
            set
            {
                if (NonAliasCacheSize != value)
                {
                    OnBeforeUpdateSettings("NonAliasCacheSize", value);
                    SetIntegerValue("NonAliasCacheSize", value);
                    OnAfterUpdateSettings("NonAliasCacheSize", value);
                }
            }
        }

        public static int NonAliasCacheDuration
        {
            get { return GetIntegerValue("NonAliasCacheDuration"); }
            set
            {
                if (NonAliasCacheDuration != value)
                {
                    OnBeforeUpdateSettings("NonAliasCacheDuration", value);
                    SetIntegerValue("NonAliasCacheDuration", value);
                    OnAfterUpdateSettings("NonAliasCacheDuration", value);
                }
            }
        }

        public static bool IsCommunityAliasingEnabled
        {
            get { return GetBooleanValue("EnableCommunityAlias"); }
            set
            {
                if (IsCommunityAliasingEnabled != value)
                {
                    OnBeforeUpdateSettings("EnableCommunityAlias", value);
                    SetBooleanValue("EnableCommunityAlias", value);
                    OnAfterUpdateSettings("EnableCommunityAlias", value);
                }
            }
        }

        public static bool EnableCommunityCaching
        {
            get { return GetBooleanValue("EnableCommunityCaching"); }
            set
            {
                if (EnableCommunityCaching != value)
                {
                    OnBeforeUpdateSettings("EnableCommunityCaching", value);
                    SetBooleanValue("EnableCommunityCaching", value);
                    OnAfterUpdateSettings("EnableCommunityCaching", value);
                }
            }
        }

        public static int CommunityCacheSize
        {
            get { return GetIntegerValue("CommunityCacheSize"); }
            set
            {
                if (CommunityCacheSize != value)
                {
                    OnBeforeUpdateSettings("CommunityCacheSize", value);
                    SetIntegerValue("CommunityCacheSize", value);
                    OnAfterUpdateSettings("CommunityCacheSize", value);
                }
            }
        }

        public static int CommunityCacheDuration
        {
            get { return GetIntegerValue("CommunityCacheDuration"); }
            set
            {
                if (CommunityCacheDuration != value)
                {
                    OnBeforeUpdateSettings("CommunityCacheDuration", value);
                    SetIntegerValue("CommunityCacheDuration", value);
                    OnAfterUpdateSettings("CommunityCacheDuration", value);
                }
            }
        }

        /// <summary>
        /// The stored string is upper-cased, so "True", "true" and "TRUE" all read as true. Any
        /// other text reads as false, and bool.ToString writes "True" or "False", which round-trip
        /// here. A missing setting name throws from the dictionary lookup in GetFromCache.
        /// </summary>
        private static bool GetBooleanValue(string settingName)
        {
            var value = GetFromCache(settingName);
            if (value.ToUpper() == "TRUE")
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// The new value is written to the data layer first, then the whole settings cache is
        /// rebuilt so the next read returns the stored text.
        /// </summary>
        private static void SetBooleanValue(string settingName, bool value)
        {
            UrlAliasSettingsDal.SetSetting(settingName, value.ToString());
            RefreshCache();
        }


        /// <summary>
        /// The stored string is returned as is, with no trimming or null check.
        /// </summary>
        private static string GetStringValue(string settingName)
        {
            var value = GetFromCache(settingName);
            return value;
        }

        private static void SetStringValue(string settingName, string value)
        {
            UrlAliasSettingsDal.SetSetting(settingName, value);
            RefreshCache();
        }

        /// <summary>
        /// int.TryParse leaves result at 0 when parsing fails, so a stored "abc", an empty string
        /// or a null reads as 0 rather than throwing.
        /// </summary>
        private static int GetIntegerValue(string settingName)
        {
            int result;
            int.TryParse(GetFromCache(settingName), out result);
            return result;
        }

        /// <summary>
        /// Only the absolute value is stored, so -15 is saved as "15". Every integer setter depends
        /// on this for non-negative values.
        /// </summary>
        private static void SetIntegerValue(string settingName, int value)
        {
            value = Math.Abs(value);
            UrlAliasSettingsDal.SetSetting(settingName, value.ToString());
            RefreshCache();
        }

        /// <summary>
        /// Built once from the comma-separated PageExtensions setting and reused until ClearCache
        /// nulls it.
        /// </summary>
        public static List<string> PageExtensionList
        {
            get
            {
                // Double-checked locking: the outer test skips the lock on the common path, and
                // the inner test stops a second thread that waited on the lock from rebuilding a
                // list the first thread has already filled.
                if (_PageExtensionList == null)
                {
                    lock (_PadLock)
                    {
                        if (_PageExtensionList == null)
                        {
                            // The split does not trim or drop empty entries, so "aspx, html,"
                            // yields "aspx", " html" and "".
                            string[] pageExtensionArray = PageExtensions.Split(',');
                            _PageExtensionList = new List<string>();
                            foreach (var extension in pageExtensionArray)
                            {
                                _PageExtensionList.Add(extension);
                            }
                        }
                    }
                }
                return _PageExtensionList;
            }
        }

        /// <summary>
        /// Shared by every getter. Null means not loaded, and the SettingsCache property or
        /// LoadCache fills it from UrlAliasSettingsDal.GetAll.
        /// </summary>
        static private Dictionary<string, string> _SettingCache = null;
        /// <summary>
        /// Guards loading of _SettingCache. PageExtensionList uses the separate _PadLock, so the
        /// two loads do not block each other.
        /// </summary>
        static private readonly object padlock = new object();
        static private List<string> _PageExtensionList = null;

        /// <summary>
        /// Loads every setting in a single GetAll call on first use, using the same double-checked
        /// pattern as PageExtensionList, and returns the shared dictionary after that.
        /// </summary>
        static private Dictionary<string, string> SettingsCache
        {
            get
            {
                if (_SettingCache == null)
                {
                    lock (padlock)
                    {
                        if (_SettingCache == null)
                        {
                            _SettingCache = UrlAliasSettingsDal.GetAll();
                        }
                    }
                }
                return _SettingCache;
            }
        }

        /// <summary>
        /// Uses the Dictionary indexer, so a name the data layer did not return throws
        /// KeyNotFoundException rather than returning null.
        /// </summary>
        private static string GetFromCache(string name)
        {
            return SettingsCache[name];
        }

        /// <summary>
        /// Empties and releases the shared settings dictionary and extension list so the next
        /// access reloads them. It also clears the non-alias entries in UrlAliasCache, because
        /// those may have been produced under the old settings.
        /// </summary>
        public static void ClearCache()
        {
            if (_SettingCache != null)
            {
                // Clear empties the old dictionary object itself, so any code still holding a
                // reference to it sees no entries either.
                _SettingCache.Clear();
            }
            _SettingCache = null;
            if (_PageExtensionList != null)
            {
                _PageExtensionList.Clear();
                _PageExtensionList = null;
            }

            UrlAliasCache.ClearNonAliasCache();
        }

        /// <summary>
        /// Reloads right after clearing, so the read that follows a setter finds the dictionary
        /// already filled instead of loading it on demand.
        /// </summary>
        public static void RefreshCache()
        {
            ClearCache();
            LoadCache();
        }
        /// <summary>
        /// Uses the same double-checked locking on padlock as SettingsCache, so a reader that
        /// started loading after ClearCache and this call produce a single load between them.
        /// </summary>
        private static void LoadCache()
        {
            if (_SettingCache == null)
            {
                lock (padlock)
                {
                    if (_SettingCache == null)
                    {
                        // The empty dictionary is replaced by the GetAll result on the next line,
                        // so _SettingCache ends up holding whatever the data layer returns.
                        _SettingCache = new Dictionary<string, string>();
                        _SettingCache = UrlAliasSettingsDal.GetAll();
                    }
                }
            }
        }

        /// <summary>
        /// Goes to the data layer on every call. The answer is not stored in the settings cache and
        /// ClearCache does not affect it.
        /// </summary>
        public static bool IsMultiSite()
        {
            return UrlAliasSettingsDal.IsMultiSite();
        }

        /// <summary>
        /// Reading Strategies here loads the strategy list on the first setter call that changes a
        /// value.
        /// </summary>
        private static void OnBeforeUpdateSettings(string settingsName, object value)
        {
            foreach (var strategy in Strategies)
            {
            }
        }

        /// <summary>
        /// Runs only after SetSetting and RefreshCache have finished, so a getter read at this
        /// point returns the new value.
        /// </summary>
        private static void OnAfterUpdateSettings(string settingsName, object value)
        {
            foreach (var strategy in Strategies)
            {
            }
        }
        
    }

}
