/*
 * Supplies a fixed two-entry list of suggested string values through the standard TypeConverter
 * values mechanism.
 */
namespace Jallavik.Cms.Controls
{
    internal class ProductSearchCssTypeConverter : DynamicParameterTypeConverter
    {
        public override System.ComponentModel.TypeConverter.StandardValuesCollection GetStandardValues(System.ComponentModel.ITypeDescriptorContext context)
        {
            // The context argument is ignored, so every caller receives these same two entries in
            // this order.
            return new System.ComponentModel.TypeConverter.StandardValuesCollection(new string[] { "ProductSearch.css", "(Path To Custom CSS)" });
        }
    }
}
