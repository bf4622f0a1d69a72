/*
 * Converts a bool to lowercase "true" or "false", whereas bool.ToString yields "True" or "False".
 */
namespace Jallavik.Cms.Controls.Support.Utilities
{
    class Conversion
    {
        public static string GetBoolString(bool flag)
        {
            if (flag == false)
            {
                return "false";
            }
            else
            {
                return "true";
            }

        }
    }
}
