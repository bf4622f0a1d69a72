namespace Jallavik.Cms.Controls {
    using System.Web;
    using System.Web.UI;
    using System.ComponentModel;

    /// <summary>
    /// About: FavoriteLinkConverter
    /// Creates a dropdown to be used for Favorites links in the PropertyGrid.
    /// 
    /// Purpose: Allows rendering an HTML dropdown for Favorites-related link 
    /// properties in the property inspector.
    /// </summary>
    /// <seealso cref="">
    /// No Seealso.
    /// </seealso>
    /// <exception >
    /// No Exceptions.
    /// </exception>
    internal class FavoriteLinkConverter : DynamicParameterTypeConverter {
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context) {
            // The single entry is a placeholder the user replaces with a link of their own.
            return new StandardValuesCollection(new string[] { "(Custom Link)" });
        }
    }
}
