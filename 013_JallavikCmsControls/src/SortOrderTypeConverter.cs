/*
 * Supplies the fixed design-time choices "Ascending" and "Descending" for a sort-order property,
 * overriding only the standard-value list of DynamicParameterTypeConverter.
 */
using Jallavik.Cms.API.Content;

namespace Jallavik.Cms.Controls
{
    internal class SortOrderTypeConverter : DynamicParameterTypeConverter
    {
        public override System.ComponentModel.TypeConverter.StandardValuesCollection GetStandardValues(System.ComponentModel.ITypeDescriptorContext context)
        {
            //Return two choices for combo box
            return new System.ComponentModel.TypeConverter.StandardValuesCollection(new string[] { "Ascending", "Descending" });
        }
    }
}
