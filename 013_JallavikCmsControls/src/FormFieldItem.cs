/*
 * Wraps one form field definition as a bindable item whose metadata is read-only and whose Value
 * can be set. The internal constructor copies the definition's metadata and looks up the
 * definition's datalist by name in the supplied array. When it finds the datalist, it keeps a
 * reference to it and turns its entries into an editable list of FormFieldItemDatalistItem. The
 * Value starts as null and is filled in by callers. FormFieldItemConverter turns an item back into
 * a FormFieldDefinition, using the stored datalist to recover the datalist name.
 */
namespace Jallavik.Cms.Controls
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Globalization;
    using System.Web.UI;
    using System.Web.UI.Design;
    using Jallavik.Cms;
    using Jallavik.Cms.API;
    using Jallavik.Cms.API.Content;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;

    /// <summary>
    /// ValidationProperty makes ASP.NET validators check Value, and the TypeConverter attribute
    /// lets TypeDescriptor-based callers convert an item back to a FormFieldDefinition.
    /// </summary>
    [DefaultProperty("FieldName")]
    [ValidationProperty("Value")]
    [TypeConverter(typeof(FormFieldItemConverter))]
    public class FormFieldItem
    {
        private string m_DisplayName;
        private string m_FieldName;
        private string m_Datatype;
        private string m_Basetype;
        private string m_ContentType;
        private string m_Language;
        private string m_XPath;

        /// <summary>
        /// This stays null when the definition names no datalist or no datalist in the array
        /// matches, and it is an empty list when the entries could not be converted.
        /// </summary>
        private List<FormFieldItemDatalistItem> m_DatalistItems;
        /// <summary>
        /// The converter reads this to write DatalistName back out.
        /// </summary>
        private FormFieldDatalist m_OriginalDatalist;

        private string m_Value;

        /// <summary>
        /// The field is read without a null check, so passing a null field throws a
        /// NullReferenceException, while a null datalists array just means no options.
        /// </summary>
        internal FormFieldItem(FormFieldDefinition field, FormFieldDatalist[] datalists)
        {
            this.m_DisplayName = field.DisplayName;
            this.m_FieldName = field.FieldName;
            this.m_Datatype = field.Datatype;
            this.m_Basetype = field.Basetype;
            this.m_ContentType = field.ContentType;
            this.m_Language = field.Language;
            this.m_XPath = field.XPath;
            this.m_DatalistItems = null;
            this.m_OriginalDatalist = null;

            // search for the datalist name and set it up if found
            if (field.DatalistName != string.Empty && datalists != null)
            {
                // The loop stops at the first datalist whose Name equals the definition's
                // DatalistName, so a later datalist with the same name is never used.
                for (int i = 0; i < datalists.Length; i++)
                {
                    if (field.DatalistName == datalists[i].Name)
                    {
                        this.m_OriginalDatalist = datalists[i];
                        try
                        {
                            // Each source entry is turned into a new FormFieldItemDatalistItem
                            // through the static Create method, which serves as the Converter
                            // delegate.
                            this.m_DatalistItems = new List<FormFieldItemDatalistItem>(Array.ConvertAll(this.m_OriginalDatalist.DatalistItems, FormFieldItemDatalistItem.Create));
                        }
                        catch
                        {
                            // If the conversion throws, the item still keeps m_OriginalDatalist
                            // but gets an empty option list, so DatalistItems is not null here.
                            this.m_DatalistItems = new List<FormFieldItemDatalistItem>();
                        }
                        break;
                    }
                }
            }

            this.m_Value = null;
        }

        [Category("Appearance")]
        [Description("Name of the field suitable for display.")]
        public string DisplayName
        {
            get
            {
                return this.m_DisplayName;
            }
        }

        [Category("Data")]
        [Description("Name of the field suitable for XML or programmatic processing.")]
        public string FieldName
        {
            get
            {
                return this.m_FieldName;
            }
        }

        [Category("Data")]
        [Description("Type of the field's data value, generally conforming to W3C XML Schema types.")]
        public string Datatype
        {
            get
            {
                return this.m_Datatype;
            }
        }

        [Category("Data")]
        [Description("Basic type of the field's data value, for example, 'text'.")]
        public string Basetype
        {
            get
            {
                return this.m_Basetype;
            }
        }

        [Category("Data")]
        [Description("Type of content allowed within the field")]
        public string ContentType
        {
            get
            {
                return this.m_ContentType;
            }
        }

        [Category("Data")]
        [Description("Language code of the datalist. For example, en or en-US.")]
        public string Language
        {
            get
            {
                return this.m_Language;
            }
        }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Category("Advanced")]
        [Description("XPath location of the field.")]
        internal string XPath
        {
            get
            {
                return this.m_XPath;
            }
        }

        /// <summary>
        /// The getter returns the stored list itself, so when a caller adds or removes options,
        /// this item's options change too.
        /// </summary>
        [Browsable(false)]
        [Category("Data")]
        [Description("List of options for this field's value, if applicable, otherwise null/Nothing.")]
        public List<FormFieldItemDatalistItem> DatalistItems
        {
            get
            {
                return this.m_DatalistItems;
            }
        }

        [Browsable(false)]
        [Category("Data")]
        [Description("The value of this field.")]
        public string Value
        {
            get
            {
                return this.m_Value;
            }
            set
            {
                this.m_Value = value;
            }
        }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        internal FormFieldDatalist OriginalDatalist
        {
            get
            {
                return this.m_OriginalDatalist;
            }
        }

        public override string ToString()
        {
            return this.m_FieldName;
        }
    }

    /// <summary>
    /// The only conversion added here is to FormFieldDefinition, and every other destination type
    /// goes to TypeConverter.
    /// </summary>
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

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (typeof(FormFieldDefinition) == destinationType)
            {
                // A null value gives back a null definition, not an exception.
                if (value == null)
                {
                    return null;
                }

                // The cast throws InvalidCastException if the value is not a FormFieldItem.
                FormFieldItem item = (FormFieldItem)value;
                FormFieldDefinition def = new FormFieldDefinition();

                def.ContentType = item.ContentType;
                // DatalistName is taken from the datalist found at construction time, so an item
                // that had no match gets an empty name.
                if (item.OriginalDatalist != null)
                {
                    def.DatalistName = item.OriginalDatalist.Name;
                }
                else
                {
                    def.DatalistName = "";
                }
                def.Datatype = item.Datatype;
                def.DisplayName = item.DisplayName;
                def.FieldName = item.FieldName;
                def.Language = item.Language;
                def.XPath = item.XPath;

                return def;
            }
            return base.ConvertTo(context, culture, value, destinationType); // Let the base class decide
        }
    }
}
