/*
 * Supplies the fixed choices offered for DynamicParameter; ContentFlagging treats index 1, "None -
 * Use Default", or a blank entry as static mode.
 */
using System.ComponentModel;

namespace Jallavik.Cms.Controls
{
    class DynamicContentIDTypeConverter : DynamicParameterTypeConverter
    {
        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            return new TypeConverter.StandardValuesCollection(new string[] { "", "None - Use Default", "id", "ekfrm", "pageid" });
        }
    }
}
