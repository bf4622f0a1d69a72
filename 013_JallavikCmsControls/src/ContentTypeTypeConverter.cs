/*
 * Gives designers a fixed list of three content-type choices for a property, overriding only the
 * standard values of its base converter.
 */
namespace Jallavik.Cms.Controls
{
    using System.ComponentModel;
    using System.ComponentModel.Design;

    internal class ContentTypeTypeConverter : DynamicParameterTypeConverter
    {
        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // The context is never read, so every caller gets the same three strings in this
            // order.
            return new TypeConverter.StandardValuesCollection(new[]
            {
                "Content",
                "Forms",
                "Content and Forms"
            });
        }
    }
}
