namespace Jallavik.Cms.Controls  {
    using System.ComponentModel;

    /// <summary>
    /// About: XsltActivityStreamTypeConverter
    /// Creates a dropdown
    /// 
    /// Purpose: Allows rendering an HTML dropdown for activity stream xslt
    /// properties in the HTML editor control's property inspector.
    /// </summary>
    /// <seealso cref="">
    /// No Seealso.
    /// </seealso>
    /// <exception >
    /// No Exceptions.
    /// </exception>
    internal class XsltActivityStreamTypeConverter : DynamicParameterTypeConverter {
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context) {
            // "None" and "Builtin" are fixed choices; the last entry is a placeholder for a custom
            // file path.
            return new StandardValuesCollection(new string[] { "None", "Builtin", "(Path To Custom Xslt)" });
        }
    }
}
