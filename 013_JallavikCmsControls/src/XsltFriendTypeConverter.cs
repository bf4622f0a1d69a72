namespace Jallavik.Cms.Controls {
    using System.IO;
    using System.Web;
    using System.Web.UI;
    using System.ComponentModel;

    /// <summary>
    /// About: XsltFriendTypeConverter
    /// Creates a dropdown to be used for Friends xslt in the PropertyGrid.
    /// 
    /// Purpose: Allows rendering an HTML dropdown for Friends-related xslt 
    /// properties in the property inspector.
    /// </summary>
    /// <seealso cref="">
    /// No Seealso.
    /// </seealso>
    /// <exception >
    /// No Exceptions.
    /// </exception>
    internal class XsltFriendTypeConverter : DynamicParameterTypeConverter {
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context) {
            // The single entry is a placeholder; the user types the path to their own XSLT.
            return new StandardValuesCollection(new string[] { "(Path To Custom Xslt)" });
        }
    }
}
