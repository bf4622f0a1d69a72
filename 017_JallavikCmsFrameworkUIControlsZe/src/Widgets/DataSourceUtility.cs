/*
 * Parses text as an int, returning defaultValue for null, empty, non-numeric or out-of-range text;
 * "12" gives 12.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    internal static class DataSourceUtility
    {
        public static int GetInt(string text, int defaultValue)
        {
            int retVal;

            if (!string.IsNullOrEmpty(text) && int.TryParse(text, out retVal))
            {
                return retVal;
            }

            return defaultValue;
        }

    }
}
