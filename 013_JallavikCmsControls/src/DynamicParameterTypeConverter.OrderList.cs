/*
 * Two type converters give properties a fixed list of standard values: one offers a stylesheet
 * file name, the other an XSLT file name, each followed by a custom-path entry.
 */
namespace Jallavik.Cms.Controls
{
    using System.ComponentModel;
    using System.Web;

    internal class OrderListCssTypeConverter:DynamicParameterTypeConverter
    {
        public override System.ComponentModel.TypeConverter.StandardValuesCollection
            GetStandardValues(ITypeDescriptorContext context)
        {
            // The context is ignored, so every property gets these same two entries in this order.
            string[] custom = { "OrderList.css", "(Path To Custom CSS)" };
                return new StandardValuesCollection(custom);
        }
    }

    internal class XsltOrderTypeConverter:DynamicParameterTypeConverter
    {
        public override System.ComponentModel.TypeConverter.StandardValuesCollection
            GetStandardValues(ITypeDescriptorContext context)
        {
            // Same pattern as the stylesheet converter above.
            string[] custom = { "OrderList.xsl", "(Path To Custom Xslt)" };
            return new StandardValuesCollection(custom);        
        }
    }
}
