using System;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Web.UI;
using System.Globalization;



namespace Jallavik.Cms.Controls
{
    /// <summary>This type Converter offers a dropdown list of standard values
    /// while still allowing a value to be typed in.
    /// </summary>
    class DynamicParameterTypeConverter : TypeConverter
    {
        /// <summary>
        /// GetStandardValuesSupported - the standard values are always offered.
        /// </summary>
        public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
        {
            // Always true, so the designer always offers a dropdown.
            return true;
        }

        /// <summary>
        /// GetStandardValuesExclusive - In the property visualization in VS, want to 
        /// allow the user to either select a control or put it in manually.
        /// </summary>
        public override bool GetStandardValuesExclusive(ITypeDescriptorContext context)
        {
            // False lets the user type a value that is not in the list, for example a custom XSLT
            // or CSS path.
            return false;
        }

        /// <summary>
        /// CanConvertFrom - ability to convert a string from the dropdown list.
        /// </summary>
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            if (typeof(string) == sourceType)
                return true;
            return base.CanConvertFrom(context, sourceType);
        }

        /// <summary>
        /// Convert from - if the value converting from is empty, return a empty value. If the 
        /// value that is coming in is a string, make sure user is allowed to edit even dropdown
        /// list is full and return the value.
        /// </summary>
        public override object ConvertFrom(ITypeDescriptorContext context,
                                            CultureInfo culture,
                                            object value)
        {
            // A null value becomes an empty string, and strings pass through unchanged, so
            // free-typed values are accepted as they are; other types go to the base converter.
            if (value == null)
            {
                return string.Empty;
            }
            if (value is string)
            {
                return value;
            }
            return base.ConvertFrom(context, culture, value);
        }
    }
}
