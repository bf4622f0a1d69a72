using System.ComponentModel;

namespace Jallavik.Cms.Controls
{
    // The class to provide a list of options for the Cascading Dropdown
    // for the DisplayXslt property of the commerce based server controls.
    class XsltRecTypeConverter : DynamicParameterTypeConverter
    {
        /// <summary>
        /// Recommendation.xsl matches the control's DisplayXslt default, which that setter expands
        /// with the commerce XSL folder path.
        /// </summary>
        public override System.ComponentModel.TypeConverter.StandardValuesCollection
            GetStandardValues(ITypeDescriptorContext context)
        {
            string[] cssOptions
                = new string[] { "Recommendation.xsl", "(Path To Custom Xslt)" };
            return new System.ComponentModel.TypeConverter.StandardValuesCollection(cssOptions);
        }
    }
}
