/*
 * Supplies two standard values, ProductList.xsl and a custom-Xslt entry, on top of
 * DynamicParameterTypeConverter.
 */
namespace Jallavik.Cms.Controls
{
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;

    internal class XsltProductListTypeConverter : DynamicParameterTypeConverter
    {
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // The array is built anew on each call and does not depend on the context.
            return new StandardValuesCollection(
                (ICollection)new string[] { "ProductList.xsl", "(Path To Custom Xslt)" });
        }
    }
}
