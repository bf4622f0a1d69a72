/*
 * Offers property grids three standard choices for an XSLT setting: none, built-in, or a
 * placeholder for a custom path.
 */
using System;
using System.ComponentModel;

namespace Jallavik.Cms.Controls
{
    #region [ ConverterClasses ]
    internal class XsltMicroMessagingTypeConverter : DynamicParameterTypeConverter
    {
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            return new StandardValuesCollection(new String[]{"None", "Builtin", "(Path To Custom Xslt)"});
        }
    }
    #endregion
} // EOF - namespace Jallavik.Cms.Controls
