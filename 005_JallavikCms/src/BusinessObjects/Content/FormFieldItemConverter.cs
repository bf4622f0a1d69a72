/*
 * Type converter that turns a FormFieldItem back into a stored FormFieldDefinition; conversions to
 * any other type are handed to the base TypeConverter.
 */
namespace Jallavik.Cms.BusinessObjects.Content
{
    using System;
    using System.ComponentModel;
    using System.Globalization;
    using System.Runtime.CompilerServices;

    internal class FormFieldItemConverter : TypeConverter
    {
        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            if (typeof(FormFieldDefinition) == destinationType)
            {
                return true;
            }
            return base.CanConvertTo(context, destinationType);
        }

        /// <summary>
        /// A null value gives null, and a value that is not a FormFieldItem makes the cast throw.
        /// The definition copies the item's descriptive strings, takes its datalist name from the
        /// original datalist or an empty string when there is none, and does not include Value.
        /// CreateFormFieldList later replaces this datalist name with a per-field one.
        /// </summary>
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (typeof(FormFieldDefinition) == destinationType)
            {
                if (value == null)
                {
                    return null;
                }
                FormFieldItem item = (FormFieldItem) value;
                FormFieldDefinition definition = new FormFieldDefinition();
                definition.ContentType = item.ContentType;
                if (item.OriginalDatalist != null)
                {
                    definition.DatalistName = item.OriginalDatalist.Name;
                }
                else
                {
                    definition.DatalistName = "";
                }
                definition.Datatype = item.Datatype;
                definition.DisplayName = item.DisplayName;
                definition.FieldName = item.FieldName;
                definition.Language = item.Language;
                definition.XPath = item.XPath;
                return definition;
            }
            return base.ConvertTo(context, culture, value, destinationType);
        }
    }
}
