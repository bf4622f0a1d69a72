/*
 * Looks up a key in the application's global resources under one fixed class name, and falls back
 * to the caller's default when the entry is absent or the resource class cannot be found.
 */
namespace Jallavik.Cms.Framework.UI.Controls
{
    using System.Resources;
    using System.Web;

    internal static class ResourceUtility
    {
        internal static string GetResource(string key, string defaultValue = "")
        {
            try
            {
                object resource = HttpContext.GetGlobalResourceObject("Jallavik_Cms_Framework_UI_Controls", key);

                if (resource != null)
                {
                    // Global resource found, return it.
                    return resource.ToString();
                }
            }
            catch (MissingManifestResourceException)
            {
                // Resource class not found, return default value.
            }

            // Reached both when the lookup returns null and when the resource class is missing.
            return defaultValue;
        }
    }
}
