namespace Jallavik.Cms.Controls {
    using System.IO;
    using System.Web;
    using System.Web.UI;
    using System.ComponentModel;

    /// <summary>
    /// About: XsltFavoriteTypeConverter
    /// Creates a dropdown to be used for Favorites xslt in the PropertyGrid.
    /// 
    /// Purpose: Allows rendering an HTML dropdown for Favorites-related xslt 
    /// properties in the property inspector.
    /// </summary>
    /// <seealso cref="">
    /// No Seealso.
    /// </seealso>
    /// <exception >
    /// No Exceptions.
    /// </exception>
    internal class XsltFavoriteTypeConverter :  DynamicParameterTypeConverter {
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context) {
            // "Builtin" selects the built-in XSLT; the other entry is a placeholder for a custom
            // file path.
            return new StandardValuesCollection(new string[] { "Builtin", "(Path To Custom Xslt)" });
        }
    }
}
