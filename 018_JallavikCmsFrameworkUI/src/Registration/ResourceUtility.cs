/*
 * Looks up a string in the global resource class Jallavik_Cms_Framework_UI_Registration. It
 * returns the supplied default, an empty string unless given, when the key has no entry or the
 * resource file can't be found.
 */
namespace Jallavik.Cms.Framework.UI.Registration
{
    using System.Linq;
    using System.Resources;
    using System.Web;

    /// <summary>
    /// Extracts strings from the resources file
    /// </summary>
    internal static class ResourceUtility
    {
        internal static string GetResource(string key, string defaultValue = "")
        {

            try
            {

                var resourceString = HttpContext.GetGlobalResourceObject(
                    "Jallavik_Cms_Framework_UI_Registration", key);

                if (resourceString != null)
                {

                    return resourceString.ToString();
                }
                
            }
            catch (MissingManifestResourceException) // some environments missing resource files
            {
            }

            return defaultValue;
        }
    }
}
