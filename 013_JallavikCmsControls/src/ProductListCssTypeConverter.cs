/*
 * Offers a fixed pair of strings as a property's standard values, keeping all other behaviour of
 * DynamicParameterTypeConverter.
 */
namespace Jallavik.Cms.Controls
{
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;

    internal class ProductListCssTypeConverter : DynamicParameterTypeConverter
    {
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // The context is ignored, so every caller gets these two entries in this order.
            return new StandardValuesCollection(
                (ICollection)new string[] { "ProductList.css", "(Path To Custom CSS)" });
        }
    }
}
