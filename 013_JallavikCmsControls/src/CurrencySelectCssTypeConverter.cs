namespace Jallavik.Cms.Controls
{
    using System.ComponentModel;
    using System.Web.UI.Design;

    /// <summary>
    /// Gets currency select css type.
    /// </summary>
    internal class CurrencySelectCssTypeConverter : DynamicParameterTypeConverter
    {
        /// <summary>
        /// Returns a collection of standard values for the data type this type converter is designed 
        /// for when provided with a format context.
        /// </summary>
        /// <param name="context">An ITypeDescriptorContext that provides a format context.</param>
        /// <returns>A StandardValuesCollection that holds a standard set of valid values,
        /// or null if the data type does not support a standard set of values.</returns>
        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // The designer lists the default stylesheet name next to placeholder text that the
            // user replaces with the path of a custom stylesheet.
            return new TypeConverter.StandardValuesCollection(new string[] { "CurrencySelect.css", "(Path To Custom CSS)" });
        }
    }
}
