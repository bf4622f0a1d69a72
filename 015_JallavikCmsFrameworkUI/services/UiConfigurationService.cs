/*
 * Reads the script and style registration settings from the ui section's registration element,
 * looking each one up by name on every property read, with nothing cached. Text settings come back
 * as stored, flags go through bool.TryParse and numbers through an invariant-culture parse, and
 * any value that fails to parse reads the same as a missing one.
 */
using System;
using System.Globalization;
using Jallavik.Cms.Framework.UI.Configuration;

namespace Jallavik.Cms.Framework.UI.Services
{
    /// <summary>
    /// The settings of script and style registration, from the registration element of the ui
    /// section (one name and value per property). A setting that is missing reads as false, 0 or
    /// empty.
    /// </summary>
    public class UiConfigurationService : IUiConfigurationService
    {
        public bool LoadDefaultThemeRollerTheme { get { return Boolean("LoadDefaultThemeRollerTheme"); } }
        public string DefaultThemeRollerPath { get { return Setting("DefaultThemeRollerPath"); } }
        public double CacheTimeout { get { return Number("CacheTimeout"); } }
        public bool AllowJavaScriptRegistration { get { return Boolean("AllowJavaScriptRegistration"); } }
        public bool AllowJavaScriptAggregation { get { return Boolean("AllowJavaScriptAggregation"); } }
        public bool AllowJavaScriptMinification { get { return Boolean("AllowJavaScriptMinification"); } }
        /// <summary>
        /// The cast to int drops the fraction, so "3600.9" gives 3600.
        /// </summary>
        public int JavaScriptExpires { get { return (int)Number("JavaScriptExpires"); } }
        public int JavaScriptMaxAge { get { return (int)Number("JavaScriptMaxAge"); } }
        public bool AllowCssRegistration { get { return Boolean("AllowCssRegistration"); } }
        public bool AllowCssAggregation { get { return Boolean("AllowCssAggregation"); } }
        public bool AllowCssMinification { get { return Boolean("AllowCssMinification"); } }
        public string AggregatedCssMediaAttribute { get { return Setting("AggregatedCssMediaAttribute"); } }
        public int CssExpires { get { return (int)Number("CssExpires"); } }
        public int CssMaxAge { get { return (int)Number("CssMaxAge"); } }

        /// <summary>
        /// A missing ui section or a missing element both give an empty string, which the parsers
        /// below then treat as false or 0.
        /// </summary>
        private static string Setting(string name)
        {
            UiConfigurationSection section = UiConfiguration.Configuration;
            RegistrationConfigurationElement setting = section == null ? null : section.Registration[name];
            return setting == null ? string.Empty : setting.Value;
        }

        private static bool Boolean(string name)
        {
            bool value;
            // Only "true" or "false" parse, in any letter case, so "yes" or "1" reads as false.
            return bool.TryParse(Setting(name), out value) && value;
        }

        private static double Number(string name)
        {
            double value;
            // Parsing in the invariant culture reads "1.5" as 1.5 on any server.
            // NumberStyles.Float allows a sign, a decimal point and an exponent but no thousands
            // separator, so "1,000" reads as 0.
            return double.TryParse(Setting(name), NumberStyles.Float, CultureInfo.InvariantCulture, out value) ? value : 0;
        }
    }
}
