/*
 * Supplies fixed combo-box choices for XSLT properties: a profile list and, for
 * ContentFlagging.DisplayXslt, the built-in dropdown name plus a custom-path entry.
 */
using System.Collections.Generic;
using System.ComponentModel;

namespace Jallavik.Cms.Controls
{
    class XsltProfileTypeConverter : DynamicParameterTypeConverter
    {
        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            return new TypeConverter.StandardValuesCollection(new List<string> { "Basic Profile", "ProfileBasic.xsl", "(Path To Custom Xslt)" });
        }
    }

    /// <summary>
    /// used to help render the DisplayXslt as a combobox
    /// </summary>
    class XsltContentFlaggingTypeConverter : DynamicParameterTypeConverter
    {
        /// <summary>
        /// BuildOutput compares DisplayXslt with the first entry case-insensitively; any other
        /// value goes through GetDisplayString.
        /// </summary>
        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            return new TypeConverter.StandardValuesCollection(new List<string> { "Dropdown with Comments", "(Path To Custom Xslt)" });
        }
    }
}
