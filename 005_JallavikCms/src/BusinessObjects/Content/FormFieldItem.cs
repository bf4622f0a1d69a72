/*
 * Editable form field built from a stored field definition, holding the definition's descriptive
 * strings, a settable value and, when the definition names a datalist, both that original datalist
 * and a separate copy of its options. The factory compares the copy with the original to detect
 * edits, and turns items back into definitions through the type converter named in the attributes.
 * The ValidationProperty attribute lets ASP.NET validators check Value.
 */
namespace Jallavik.Cms.BusinessObjects.Content
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Web.UI;
    using Jallavik.Cms;

    [DefaultProperty("FieldName"), ValidationProperty("Value"), TypeConverter(typeof(FormFieldItemConverter))]
    internal class FormFieldItem
    {
        private string m_Basetype;
        private string m_ContentType;
        /// <summary>
        /// Null when the field has no datalist; otherwise the editable option list, which callers
        /// change in place through DatalistItems.
        /// </summary>
        private List<FormFieldItemDatalistItem> m_DatalistItems = null;
        private string m_Datatype;
        private string m_DisplayName;
        private string m_FieldName;
        /// <summary>
        /// The datalist this item was matched to at construction; left unchanged so edits to
        /// DatalistItems can be detected and its name reused when saving.
        /// </summary>
        private FormFieldDatalist m_OriginalDatalist = null;
        /// <summary>
        /// Starts null and stays null until a caller sets it, which CreateDataItems treats as no
        /// value entered.
        /// </summary>
        private string m_Value = null;
        private string m_Language;
        private string m_XPath;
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
            // Matching runs only when the definition's datalist name is not empty and a datalist
            // array was supplied; the first datalist whose name equals it, compared with case, is
            // used and the search stops. If no name matches, both datalist fields stay null.
            if ((field.DatalistName != string.Empty) && (datalists != null))
            {
                for (int i = 0; i < datalists.Length; i++)
                {
                    if (field.DatalistName == datalists[i].Name)
                    {
                        this.m_OriginalDatalist = datalists[i];
                        try
                        {
                            // Options are copied into new objects, so editing them leaves the
                            // original datalist untouched; if the copy throws, the field keeps an
                            // empty option list rather than failing construction.
                            this.m_DatalistItems = new List<FormFieldItemDatalistItem>(Array.ConvertAll<FormFieldDatalistItem, FormFieldItemDatalistItem>(this.m_OriginalDatalist.DatalistItems, new Converter<FormFieldDatalistItem, FormFieldItemDatalistItem>(FormFieldItemDatalistItem.Create)));
                        }
                        catch
                        {
                            this.m_DatalistItems = new List<FormFieldItemDatalistItem>();
                        }
                        break;
                    }
                }
            }
        }

        [Category("Appearance"), Description("Name of the field suitable for display.")]
        public string DisplayName
        {
            get
            {
                return this.m_DisplayName;
            }
        }

        [Category("Data"), Description("Name of the field suitable for XML or programmatic processing.")]
        public string FieldName
        {
            get
            {
                return this.m_FieldName;
            }
        }

        [Category("Data"), Description("Type of the field's data value, generally conforming to W3C XML Schema types.")]
        public string Datatype
        {
            get
            {
                return this.m_Datatype;
            }
        }

        [Category("Data"), Description("Basic type of the field's data value, for example, 'text'.")]
        public string Basetype
        {
            get
            {
                return this.m_Basetype;
            }
        }

        [Category("Data"), Description("Type of content allowed within the field")]
        public string ContentType
        {
            get
            {
                return this.m_ContentType;
            }
        }

        [Category("Data"), Description("Language code of the datalist. For example, en or en-US.")]
        public string Language
        {
            get
            {
                return this.m_Language;
            }
        }

        [Description("XPath location of the field."), Category("Advanced"), Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        internal string XPath
        {
            get
            {
                return this.m_XPath;
            }
        }

        [Category("Data"), Description("List of options for this field's value, if applicable, otherwise null/Nothing."), Browsable(false)]
        public List<FormFieldItemDatalistItem> DatalistItems
        {
            get
            {
                return this.m_DatalistItems;
            }
        }

        [Category("Data"), Browsable(false), Description("The value of this field.")]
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

        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        internal FormFieldDatalist OriginalDatalist
        {
            get
            {
                return this.m_OriginalDatalist;
            }
        }

        /// <summary>
        /// Returns the field name rather than the display name.
        /// </summary>
        public override string ToString()
        {
            return this.m_FieldName;
        }
    }
}
