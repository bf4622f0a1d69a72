namespace Jallavik.Cms.Marketing
{
    using System;

    using Jallavik.Cms.Common;

    /// <summary>
    /// Holds a value for a custom field and subscriber combination.
    /// </summary>
    [Serializable]
    public class SubscriberCustomFieldData
    {
        /// <summary>
        /// Backing field for the content language property.
        /// </summary>
        private int m_intLanguage = 1033;

        /// <summary>
        /// Data field for the id property.
        /// </summary>
        private long _id = 0;

        /// <summary>
        /// Data field for the customfieldid property.
        /// </summary>
        private long _customfieldid;

        /// <summary>
        /// Data field for the subscriberid property.
        /// </summary>
        private long _subscriberid;

        /// <summary>
        /// Data field for the object type property.
        /// </summary>
        private long _objecttype;

        /// <summary>
        /// Data field for the value property.
        /// </summary>
        private string _value;

        /// <summary>
        /// The name of the Personalization Custom Field.
        /// </summary>
        private string _customfieldname;

        /// <summary>
        /// Gets or sets the id of the subscriber custom field.
        /// </summary>
        public long Id
        {
            get { return this._id; }
            set { this._id = value; }
        }

        /// <summary>
        /// Gets or sets the custom field id of the subscriber custom field.
        /// </summary>
        public long CustomFieldId
        {
            // This links the value to a CustomFieldData by its id. Nothing in this class checks
            // that the field exists.
            get { return this._customfieldid; }
            set { this._customfieldid = value; }
        }

        /// <summary>
        /// Gets or sets the custom field's object type (i.e. which subscriber list).
        /// </summary>
        public long ObjectType
        {
            // Unlike CustomFieldData.ObjectType, this is a plain long rather than an enum, so
            // values must be converted when the two are compared.
            get { return this._objecttype; }
            set { this._objecttype = value; }
        }

        /// <summary>
        /// Gets or sets the subscriber id.
        /// </summary>
        public long SubscriberId
        {
            get { return this._subscriberid; }
            set { this._subscriberid = value; }
        }

        /// <summary>
        /// Gets or sets the language of this custom field's value.
        /// </summary>
        public int ContentLanguage
        {
            // This defaults to 1033 unless assigned.
            get { return this.m_intLanguage; }
            set { this.m_intLanguage = value; }
        }

        /// <summary>
        /// Gets or sets the value of the subscriber custom field.
        /// </summary>
        public string Value
        {
            // Every value is stored as text regardless of the field's ValueType, so callers parse
            // it as needed.
            get { return this._value; }
            set { this._value = value; }
        }

        /// <summary>
        /// Gets or sets the name of the personalization custom field.
        /// </summary>
        public string CustomFieldName
        {
            // This name is held alongside the id for display. This class does not keep it in step
            // with CustomFieldData.Name.
            get { return this._customfieldname; }
            set { this._customfieldname = value; }
        }   
    }
}
