/*
 * Gives designers three fixed choices for a message board XSLT setting, overriding only the
 * standard values of its base converter.
 */
namespace Jallavik.Cms.Controls
{
    using System.ComponentModel;
    using System.ComponentModel.Design;

    internal class XsltMessageBoardDataTypeConverter : DynamicParameterTypeConverter
    {
        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // The context is ignored, so every property using this converter sees the same three
            // strings in this order.
            return new TypeConverter.StandardValuesCollection(new[]
            {
                "None",
                "Builtin",
                "(Path To Custom Xslt)"
            });
        }
    }
}
