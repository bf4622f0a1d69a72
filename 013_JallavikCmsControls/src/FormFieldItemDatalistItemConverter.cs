/*
 * Converts a stored FormFieldDatalistItem into an editable FormFieldItemDatalistItem, and converts
 * one back the other way. Conversions between any other types are handed to the default
 * TypeConverter behaviour.
 */
namespace Jallavik.Cms.Controls
{
    using System;
    using System.ComponentModel;
    using System.Globalization;

    /// <summary>
    /// Converts between a form field's stored datalist item (FormFieldDatalistItem) and the
    /// controls' editable FormFieldItemDatalistItem.
    /// </summary>
    internal class FormFieldItemDatalistItemConverter : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            return typeof(FormFieldDatalistItem) == sourceType || base.CanConvertFrom(context, sourceType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            if (value is FormFieldDatalistItem)
            {
                return new FormFieldItemDatalistItem((FormFieldDatalistItem)value);
            }
            // Null is returned as null here, because the base ConvertFrom would throw
            // NotSupportedException for it.
            return value == null ? null : base.ConvertFrom(context, culture, value);
        }

        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            return typeof(FormFieldDatalistItem) == destinationType || base.CanConvertTo(context, destinationType);
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (typeof(FormFieldDatalistItem) == destinationType)
            {
                FormFieldItemDatalistItem item = value as FormFieldItemDatalistItem;
                // Only DataValue and DisplayValue carry over on the way back. IsDefault is always
                // false and IsEnabled always true, whatever the original item held. A value that
                // is not a FormFieldItemDatalistItem, including null, converts to null.
                return item == null ? null : new FormFieldDatalistItem { DataValue = item.DataValue, DisplayValue = item.DisplayValue, IsDefault = false, IsEnabled = true };
            }
            return base.ConvertTo(context, culture, value, destinationType);
        }
    }
}
