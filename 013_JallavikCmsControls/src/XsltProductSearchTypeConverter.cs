namespace Jallavik.Cms.Controls
{
    using System.ComponentModel;
    using Jallavik.Cms;
    /// <summary>
    /// About: XsltProductSearchTypeConverter
    /// Creates a dropdown
    /// 
    /// Purpose: Allows rendering an HTML dropdown for product search xslt
    /// properties in the HTML editor control's property inspector.
    /// </summary>
    /// <seealso cref="">
    /// No Seealso.
    /// </seealso>
    /// <exception >
    /// No Exceptions.
    /// </exception>
    internal class XsltProductSearchTypeConverter : DynamicParameterTypeConverter
    {
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // The only suggestion is a placeholder the user types over with a path.
            return new StandardValuesCollection(new string[]{"(Path To Custom Xslt)"});
        }
    }
}
