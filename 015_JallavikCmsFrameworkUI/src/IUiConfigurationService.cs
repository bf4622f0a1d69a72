/*
 * Read-only UI settings. They cover theme loading, a cache timeout, and matching switches for
 * JavaScript and CSS registration, aggregation and minification. Each of the two has its own
 * Expires and MaxAge integers, and CSS also supplies a media attribute for the aggregated output.
 */
namespace Jallavik.Cms.Framework.UI
{
    public interface IUiConfigurationService
    {
        bool LoadDefaultThemeRollerTheme { get; }
        string DefaultThemeRollerPath { get; }
        double CacheTimeout { get; }
        bool AllowJavaScriptRegistration { get; }
        bool AllowJavaScriptAggregation { get; }
        bool AllowJavaScriptMinification { get; }
        int JavaScriptExpires { get; }
        int JavaScriptMaxAge { get; }
        bool AllowCssRegistration { get; }
        bool AllowCssAggregation { get; }
        bool AllowCssMinification { get; }
        string AggregatedCssMediaAttribute { get; }
        int CssExpires { get; }
        int CssMaxAge { get; }
    }
}
