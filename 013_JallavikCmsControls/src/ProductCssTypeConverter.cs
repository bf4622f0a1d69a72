using System.ComponentModel;

namespace Jallavik.Cms.Controls
{
    // The class to provide a list of options for the Cascading Dropdown
    // for the DisplayCss property of the commerce based server controls.
    class ProductCssTypeConverter : DynamicParameterTypeConverter
    {
        /// <summary>
        /// Lists the built-in stylesheet file first and a custom-path label second; the array is
        /// rebuilt on every call.
        /// </summary>
        public override System.ComponentModel.TypeConverter.StandardValuesCollection
            GetStandardValues(ITypeDescriptorContext context)
        {
            string[] cssOptions
                = new string[] {"Product.css", "(Path To Custom CSS)"};
            return new System.ComponentModel.TypeConverter.StandardValuesCollection(cssOptions);
        }
    }
}
