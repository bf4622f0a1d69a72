/*
 * Holds one option of a form field datalist as a display value and a data value that can both be
 * changed. The static Create and ConvertTo methods convert between these items and the content
 * layer's FormFieldDatalistItem, and FormFieldItem uses Create to build its option list. Equality
 * is by value, and it works against both this type and FormFieldDatalistItem.
 */
namespace Jallavik.Cms.Controls
{
    using System;
    using System.ComponentModel;
    using System.Security.Permissions;
    using System.Web.UI;
    using System.Web.UI.Design;
    using Jallavik.Cms;
    using Jallavik.Cms.API;
    using Jallavik.Cms.API.Content;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;

    [DefaultProperty("DataValue")]
    [ValidationProperty("DataValue")]
    [TypeConverter(typeof(FormFieldItemDatalistItemConverter))]
    public class FormFieldItemDatalistItem
    {
        private string m_DisplayValue;
        private string m_DataValue;

        #region Statics

        /// <summary>
        /// This has the shape of a Converter delegate, so Array.ConvertAll can pass it straight in.
        /// </summary>
        internal static FormFieldItemDatalistItem Create(FormFieldDatalistItem item)
        {
            return new FormFieldItemDatalistItem(item);
        }

        internal static FormFieldDatalistItem ConvertTo(FormFieldItemDatalistItem item)
        {
            // The conversion is done by FormFieldItemDatalistItemConverter, and the result is cast
            // to FormFieldDatalistItem.
            return (FormFieldDatalistItem)new FormFieldItemDatalistItemConverter().ConvertTo(item, typeof(FormFieldDatalistItem));
        }

        #endregion
        /// <summary>
        /// Copies both values from another item, and a null item throws a NullReferenceException.
        /// </summary>
        public FormFieldItemDatalistItem(FormFieldItemDatalistItem item)
        {
            this.m_DisplayValue = item.DisplayValue;
            this.m_DataValue = item.DataValue;
        }

        /// <summary>
        /// A single string becomes both values, so new FormFieldItemDatalistItem("Red") shows "Red"
        /// and stores "Red".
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

        [Category("Appearance")]
        [Description("Value suitable for display.")]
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

        [Category("Data")]
        [Description("Value suitable for XML or programmatic processing.")]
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
        /// Two items are equal when both strings match with ordinal comparison, so ("Red","r")
        /// equals another ("Red","r") but not ("Red","R").
        /// </summary>
        public override bool Equals(object obj)
        {
            if (Object.Equals(obj, null))
            {
                return false;
            }

            if (obj is FormFieldItemDatalistItem)
            {
                FormFieldItemDatalistItem item = obj as FormFieldItemDatalistItem;
                return (this.m_DisplayValue == item.DisplayValue
                    && this.m_DataValue == item.DataValue);
            }
            else if (obj is FormFieldDatalistItem)
            {
                FormFieldDatalistItem item = obj as FormFieldDatalistItem;
                return (this.m_DisplayValue == item.DisplayValue
                    && this.m_DataValue == item.DataValue);
            }

            // Any other type falls back to object.Equals, which compares references.
            return base.Equals(obj);
        }

        public override int GetHashCode()
        {
            // The hash comes from object, so it is not computed from the two values.
            return base.GetHashCode();
        }

        /// <summary>
        /// Returns the display value, so controls that call ToString show the display text, not the
        /// data value.
        /// </summary>
        public override string ToString()
        {
            return this.m_DisplayValue;
        }
    }
}
