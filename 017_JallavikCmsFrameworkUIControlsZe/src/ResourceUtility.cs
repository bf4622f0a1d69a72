/*
 * Reads strings from one global resource class by key and falls back to a caller-supplied default.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using System.Web;

    /// <summary>
    /// Looks up strings in the Jallavik_Cms_Framework_UI_Controls_ZenteTo global resource file.
    /// </summary>
    internal static class ResourceUtility
    {
        /// <summary>
        /// Returns the resource's ToString() when found. A null result and a
        /// MissingManifestResourceException both give defaultValue, empty by default. Any other
        /// exception propagates.
        /// </summary>
        internal static string GetResource( string key, string defaultValue = "" )
        {
            try
            {
                object resource = HttpContext.GetGlobalResourceObject( "Jallavik_Cms_Framework_UI_Controls_ZenteTo", key );

                if ( resource != null )
                {
                    return resource.ToString();
                }
            }
            catch ( System.Resources.MissingManifestResourceException )
            {

            }

            return defaultValue;
        }
    }
}
