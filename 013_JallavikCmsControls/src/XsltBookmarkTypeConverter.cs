/*
 * Supplies a fixed list of three string choices for a property edited through a TypeConverter,
 * building on DynamicParameterTypeConverter.
 */
using System.ComponentModel;
using System.Collections.Generic;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// The converter for the XsltBookmark Type
    /// </summary>
    internal class XsltBookmarkTypeConverter : DynamicParameterTypeConverter
    {
        /// <summary>
        /// Ignores the context and builds a new collection on every call, so the same three entries
        /// come back in this order.
        /// </summary>
        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            TypeConverter.StandardValuesCollection _xslts = new TypeConverter.StandardValuesCollection(new string[] { 
            "Explorer",
            "Flat List",
            "(Path To Custom Xslt)"
            });
            return (_xslts);
        }
    }
}
