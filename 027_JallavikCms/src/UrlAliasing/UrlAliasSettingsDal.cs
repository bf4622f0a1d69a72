/*
 * Translates between the settings screens' flat name/value strings and the alias settings manager
 * that ObjectFactory supplies for the current request. GetAll reads the stored alias settings and
 * page extensions and flattens them into string pairs. The cache sizes, cache durations and
 * several switches are returned as fixed values rather than being read. SetSetting maps one screen
 * name back onto one or more stored settings, so the two methods round-trip only the names
 * SetSetting handles. IsMultiSite queries the database directly and shares no state with the other
 * two methods.
 */
namespace Jallavik.Cms.UrlAliasing
{
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Settings.UrlAliasing;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;

    /// <summary>
    /// Reads and writes the URL aliasing settings used by the settings screens.
    /// </summary>
    internal class UrlAliasSettingsDal
    {
        #region Methods

        /// <summary>
        /// Gets all URL aliasing settings as name/value pairs.
        /// </summary>
        /// <returns>The settings keyed by name.</returns>
        public static Dictionary<string, string> GetAll()
        {
            var settings = new Dictionary<string, string>();

            // A manager is requested on each call, built from the current request's information.
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(
                ObjectFactory.GetRequestInfoProvider().GetRequestInformation());

            // Get settings from database.
            AliasSettings aliasSettings = aliasSettingsManager.Get();

            var extentions = aliasSettingsManager.GetAllExtensionsOnly();

            // These fixed names are never read from storage, and SetSetting has no case for them,
            // so edits to them are not kept.
            settings.Add("AutoCacheDuration", "3600");
            settings.Add("AutoCacheSize", "1000");
            settings.Add("CommunityCacheDuration", "3600");
            settings.Add("CommunityCacheSize", "1000");
            settings.Add("DefaultPage", "Default.aspx");
            // This reports the fallback flag as is, as does IgnoreLanguage, while IsLanguageSpecific
            // below reports its inverse.
            settings.Add("DisableLanguageAwareness", aliasSettings.IsAliasFallbackEnabled ? "True" : "False");
            // True when either folder or taxonomy aliasing is on. For example, folder on and
            // taxonomy off reports "True". SetSetting writes one value to both, so after a save
            // the two agree.
            settings.Add("EnableAutoAlias", aliasSettings.IsFolderAliasingEnabled || aliasSettings.IsTaxonomyAliasingEnabled ? "True" : "False");
            settings.Add("EnableAutoCaching", "True");
            settings.Add("EnableCaching", "True");
            // Same rule as EnableAutoAlias: user or group aliasing being on is enough to report
            // "True".
            settings.Add("EnableCommunityAlias", aliasSettings.IsUserAliasingEnabled || aliasSettings.IsGroupAliasingEnabled ? "True" : "False");
            settings.Add("EnableCommunityCaching", "True");
            settings.Add("EnableManualAlias", aliasSettings.IsManualAliasingEnabled ? "True" : "False");
            settings.Add("EnableManualCaching", "True");
            settings.Add("EnableNonAliasCaching", "True");
            settings.Add("EnableRegExAlias", aliasSettings.IsRegExAliasingEnabled ? "True" : "False");
            settings.Add("EnableRegExCaching", "True");
            settings.Add("EnableTracing", "False");
            settings.Add("IgnoreLanguage", aliasSettings.IsAliasFallbackEnabled ? "True" : "False");
            settings.Add("IsLanguageSpecific", aliasSettings.IsAliasFallbackEnabled ? "False" : "True");
            settings.Add("ManualCacheDuration", "3600");
            settings.Add("ManualCacheSize", "1000");
            settings.Add("NonAliasCacheDuration", "3600");
            settings.Add("NonAliasCacheSize", "1000");
            settings.Add("OverrideTemplate", aliasSettings.OverrideTemplate ? "True" : "False");
            // Extensions are joined with commas, so ".aspx" and ".htm" give ".aspx,.htm".
            settings.Add("PageExtensions", string.Join(",", extentions.ToArray()));
            // The enum's ToString gives its member name, which SetSetting later passes back
            // unchanged to Update.
            settings.Add("QueryStringAction", aliasSettings.QueryStringAction.ToString());
            settings.Add("RegExCacheDuration", "3600");
            settings.Add("RegExCacheSize", "1000");

            return settings;
        }

        /// <summary>
        /// Stores a single URL aliasing setting.
        /// </summary>
        /// <param name="argName">The name of the setting.</param>
        /// <param name="argValue">The value of the setting.</param>
        public static void SetSetting(string argName, string argValue)
        {
            // Obtained the same way as in GetAll, so reads and writes go through a manager built
            // for the current request.
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(
                ObjectFactory.GetRequestInfoProvider().GetRequestInformation());

            // Only the exact strings "True" and "False" become "1" and "0". Other casing such as
            // "true" reaches Update unchanged, as do non-boolean values like a QueryStringAction
            // name.
            if (argValue == "True")
            {
                argValue = "1";
            }

            if (argValue == "False")
            {
                argValue = "0";
            }

            // Names without a case here, including the cache and extension names GetAll reports,
            // fall through and are ignored without error.
            switch (argName)
            {
                case "DisableLanguageAwareness":
                    aliasSettingsManager.Update(AliasSettingName.IsAliasFallbackEnabled, argValue, 0L);
                    break;
                case "EnableAutoAlias":
                    aliasSettingsManager.Update(AliasSettingName.IsFolderAliasingEnabled, argValue, 0L);
                    aliasSettingsManager.Update(AliasSettingName.IsTaxonomyAliasingEnabled, argValue, 0L);
                    break;
                case "EnableCommunityAlias":
                    aliasSettingsManager.Update(AliasSettingName.IsGroupAliasingEnabled, argValue, 0L);
                    aliasSettingsManager.Update(AliasSettingName.IsUserAliasingEnabled, argValue, 0L);
                    break;
                case "EnableManualAlias":
                    aliasSettingsManager.Update(AliasSettingName.IsManualAliasingEnabled, argValue, 0L);
                    break;
                case "EnableRegExAlias":
                    aliasSettingsManager.Update(AliasSettingName.IsRegExAliasingEnabled, argValue, 0L);
                    break;
                case "IgnoreLanguage":
                    aliasSettingsManager.Update(AliasSettingName.IsAliasFallbackEnabled, argValue, 0L);
                    break;
                case "IsLanguageSpecific":
                    // Inverted because IsLanguageSpecific reports the opposite of the fallback
                    // flag. "True" becomes "1" above and is then stored as "0". Values other than
                    // "1" or "0" are stored as given.
                    aliasSettingsManager.Update(AliasSettingName.IsAliasFallbackEnabled, argValue == "1" ? "0" : argValue == "0" ? "1" : argValue, 0L);
                    break;
                case "OverrideTemplate":
                    aliasSettingsManager.Update(AliasSettingName.OverrideTemplate, argValue, 0L);
                    break;
                case "QueryStringAction":
                    aliasSettingsManager.Update(AliasSettingName.QueryStringAction, argValue, 0L);
                    break;
            }
        }

        /// <summary>
        /// Determines whether more than one site is defined.
        /// </summary>
        /// <returns>True if there is more than one site; otherwise false.</returns>
        public static bool IsMultiSite()
        {
            var result = false;
            // The using blocks close the connection and dispose the command even if the query
            // throws.
            using (var sqlConnection = new SqlConnection(Utilities.GetConnectionString))
            {
                sqlConnection.Open();
                using (SqlCommand command = sqlConnection.CreateCommand())
                {
                    // Counts every row of SiteView. A count above 1, such as 2, makes the result
                    // true, while 0 or 1 leaves it false.
                    const string SQL = "Select Count(*) from SiteView";
                    command.CommandText = SQL;
                    var siteCount = EkFunctions.ReadDbWholeNumber(command.ExecuteScalar());
                    if (siteCount > 1)
                    {
                        result = true;
                    }
                }
            }

            return result;
        }
        #endregion
    }
}
