/*
 * Editable option of a form field datalist, pairing a display value with a data value. Static
 * Create and ConvertTo serve as Array.ConvertAll delegates to copy options to and from the stored
 * FormFieldDatalistItem form, and Equals compares both values so edited lists can be checked
 * against their originals.
 */
namespace Jallavik.Cms.BusinessObjects.Content
{
    using System;
    using System.ComponentModel;
    using System.Web.UI;
    using Jallavik.Cms;

    [DefaultProperty("DataValue"), ValidationProperty("DataValue"), TypeConverter(typeof(FormFieldItemDatalistItemConverter))]
    internal class FormFieldItemDatalistItem
    {
        private string m_DataValue;
        private string m_DisplayValue;

        internal static FormFieldItemDatalistItem Create(FormFieldDatalistItem item)
        {
            return new FormFieldItemDatalistItem(item);
        }

        /// <summary>
        /// Goes through the converter, so the stored option comes back enabled and not default
        /// whatever the option it was first loaded from said.
        /// </summary>
        internal static FormFieldDatalistItem ConvertTo(FormFieldItemDatalistItem item)
        {
            return (FormFieldDatalistItem) new FormFieldItemDatalistItemConverter().ConvertTo(item, typeof(FormFieldDatalistItem));
        }

        public FormFieldItemDatalistItem(FormFieldItemDatalistItem item)
        {
            this.m_DisplayValue = item.DisplayValue;
            this.m_DataValue = item.DataValue;
        }

        /// <summary>
        /// With a single string, the display text doubles as the data value.
        /// </summary>
        public FormFieldItemDatalistItem(string DisplayValue)
        {
            this.m_DisplayValue = DisplayValue;
            this.m_DataValue = DisplayValue;
        }

        public FormFieldItemDatalistItem(string DisplayValue, string DataValue)
        {
            this.m_DisplayValue = DisplayValue;
            this.m_DataValue = DataValue;
        }

        public FormFieldItemDatalistItem(FormFieldDatalistItem item)
        {
            this.m_DisplayValue = item.DisplayValue;
            this.m_DataValue = item.DataValue;
        }

        [Category("Appearance"), Description("Value suitable for display.")]
        public string DisplayValue
        {
            get
            {
                return this.m_DisplayValue;
            }
            set
            {
                this.m_DisplayValue = value;
            }
        }

        [Category("Data"), Description("Value suitable for XML or programmatic processing.")]
        public string DataValue
        {
            get
            {
                return this.m_DataValue;
            }
            set
            {
                this.m_DataValue = value;
            }
        }

        /// <summary>
        /// Two options are equal when both display and data values match exactly, whether the other
        /// object is this type or a stored FormFieldDatalistItem; any other type falls back to
        /// reference equality from object.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (object.Equals(obj, null))
            {
                return false;
            }
            if (obj is FormFieldItemDatalistItem)
            {
                FormFieldItemDatalistItem item = obj as FormFieldItemDatalistItem;
                return ((this.m_DisplayValue == item.DisplayValue) && (this.m_DataValue == item.DataValue));
            }
            if (obj is FormFieldDatalistItem)
            {
                FormFieldDatalistItem datalistItem = obj as FormFieldDatalistItem;
                return ((this.m_DisplayValue == datalistItem.DisplayValue) && (this.m_DataValue == datalistItem.DataValue));
            }
            return base.Equals(obj);
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        /// <summary>
        /// Returns the display value, not the data value.
        /// </summary>
        public override string ToString()
        {
            return this.m_DisplayValue;
        }
    }
}
