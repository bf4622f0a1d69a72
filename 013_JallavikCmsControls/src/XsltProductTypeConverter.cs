using System.ComponentModel;

namespace Jallavik.Cms.Controls
{
    // The class to provide a list of options for the Cascading Dropdown
    // for the DisplayXslt property of the commerce based server controls.
    class XsltProductTypeConverter : DynamicParameterTypeConverter
    {
        /// <summary>
        /// Offers only the custom-path label. No built-in file is listed, so the designer shows a
        /// single choice.
        /// </summary>
        public override System.ComponentModel.TypeConverter.StandardValuesCollection
            GetStandardValues(ITypeDescriptorContext context)
        {
            string[] cssOptions
                = new string[] { "(Path To Custom Xslt)" };
            return new System.ComponentModel.TypeConverter.StandardValuesCollection(cssOptions);
        }
    }
}
