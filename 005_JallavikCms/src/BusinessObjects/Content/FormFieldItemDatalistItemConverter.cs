/*
 * Type converter between the editable FormFieldItemDatalistItem and the stored
 * FormFieldDatalistItem, in both directions; other source or destination types are handed to the
 * base TypeConverter.
 */
namespace Jallavik.Cms.BusinessObjects.Content
{
    using System;
    using System.ComponentModel;
    using System.Globalization;
    using System.Runtime.CompilerServices;

    internal class FormFieldItemDatalistItemConverter : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            if (typeof(FormFieldDatalistItem) == sourceType)
            {
                return true;
            }
            return base.CanConvertFrom(context, sourceType);
        }

        /// <summary>
        /// Null converts to null; a stored option becomes a new editable option copying its display
        /// and data values.
        /// </summary>
        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            if (value == null)
            {
                return null;
            }
            if (value is FormFieldDatalistItem)
            {
                return new FormFieldItemDatalistItem(value as FormFieldDatalistItem);
            }
            return base.ConvertFrom(context, culture, value);
        }

        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            if (typeof(FormFieldDatalistItem) == destinationType)
            {
                return true;
            }
            return base.CanConvertTo(context, destinationType);
        }

        /// <summary>
        /// Null gives null, and any other value must be a FormFieldItemDatalistItem or the cast
        /// throws. The result copies both values and sets fixed flags, enabled and not default,
        /// since the editable option has no fields to carry them.
        /// </summary>
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (typeof(FormFieldDatalistItem) == destinationType)
            {
                if (value == null)
                {
                    return null;
                }
                FormFieldItemDatalistItem item = (FormFieldItemDatalistItem) value;
                return new FormFieldDatalistItem { DataValue = item.DataValue, DisplayValue = item.DisplayValue, IsDefault = false, IsEnabled = true };
            }
            return base.ConvertTo(context, culture, value, destinationType);
        }
    }
}
