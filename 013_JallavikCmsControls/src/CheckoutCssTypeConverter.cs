namespace Jallavik.Cms.Controls
{
    using Jallavik.Cms.Widget;
    using System.ComponentModel;
    using System.Web.UI.Design;

    /// <summary>
    /// Gets checkout css type.
    /// </summary>
    internal class CheckoutCssTypeConverter : DynamicParameterTypeConverter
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
            // The designer offers these two entries; the second is placeholder text meant to be
            // replaced by a real stylesheet path, not a file name the control resolves.
            return new TypeConverter.StandardValuesCollection(new string[] { "Checkout.css", "(Path To Custom CSS)" });
        }
    }
}
