using System.ComponentModel;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// The query-string parameters a Menu can take its menu id from; index 1 ("None - Use Default")
    /// is the static menu (Menu.Static compares against it).
    /// </summary>
    class DynamicMenuTypeConverter : DynamicParameterTypeConverter
    {
        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            return new TypeConverter.StandardValuesCollection(new string[] { "", "None - Use Default", "menuid", "id" });
        }
    }
}
