namespace Jallavik.Cms.Controls
{
    using System.ComponentModel;
    using Jallavik.Cms;

    /// <summary>
    /// About: XsltCartTypeConverter
    /// Creates a dropdown to be used for Cart xslt in the PropertyGrid.
    /// 
    /// Purpose: Allows rendering an HTML dropdown for Cart-related xslt 
    /// properties in the property inspector.
    /// </summary>
    /// <seealso cref="">
    /// No Seealso.
    /// </seealso>
    /// <exception >
    /// No Exceptions.
    /// </exception>
    internal class XsltCartTypeConverter : DynamicParameterTypeConverter
    {
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // Choosing "Cart.xsl" makes the DisplayXslt setter add the commerce path; the other
            // entry is a placeholder the user replaces with a path.
            return new StandardValuesCollection(new string[] {
                                                    "Cart.xsl",
                                                    "(Path To Custom Xslt)",

                                });
        }
    }
}
