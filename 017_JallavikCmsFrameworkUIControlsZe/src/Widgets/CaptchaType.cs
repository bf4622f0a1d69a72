/*
 * Character sets a captcha can use: alphabetic, numeric, or both combined.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public enum CaptchaType
    {
        Alpha,
        Numeric,
        AlphaNumeric
    }
}
