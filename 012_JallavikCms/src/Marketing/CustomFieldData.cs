namespace Jallavik.Cms.Marketing
{
    using System;

    using Jallavik.Cms.Common;

    /// <summary>
    /// Defines a personalization custom field.
    /// </summary>
    [Serializable]
    public class CustomFieldData
    {
        /// <summary>
        /// Data field for the id property.
        /// </summary>
        private long _id;

        /// <summary>
        /// Data field for the name property.
        /// </summary>
        private string _name;

        /// <summary>
        /// Data field for the value type property.
        /// </summary>
        private EkEnumeration.CustomAttributeValueTypes _valuetype;

        /// <summary>
        /// Data field for the display value type property.
        /// </summary>
        private EkEnumeration.ObjectPropertyDisplayTypes _displayvaluetype;

        /// <summary>
        /// Data field for the required property.
        /// </summary>
        private bool _required;

        /// <summary>
        /// Data field for the object type property.
        /// </summary>
        private EkEnumeration.CMSObjectTypes _objecttype;

        /// <summary>
        /// Data field for the validation type property.
        /// </summary>
        private long _validationtype;

        /// <summary>
        /// Data field for the validation message property.
        /// </summary>
        private string _validationmsg;

        /// <summary>
        /// Data field for the personalization token property.
        /// </summary>
        private string _personalizationtoken;

        /// <summary>
        /// Data field for the default value property.
        /// </summary>
        private string _defaultvalue;

        /// <summary>
        /// Data field for the validation minimum value property.
        /// </summary>
        private object _validationminvalue;

        /// <summary>
        /// Data field for the validation maximum value property.
        /// </summary>
        private object _validationmaxvalue;

        /// <summary>
        /// Data field for the validation select list property.
        /// </summary>
        private string _validationselectlist;

        /// <summary>
        /// Backing field for the content language property.
        /// </summary>
        private int m_intLanguage = 1033;

        /// <summary>
        /// Gets or sets the id of the custom field.
        /// </summary>
        public long Id
        {
            // A new instance has Id 0, a null Name and the zero values of its three enums.
            get { return this._id; }
            set { this._id = value; }
        }

        /// <summary>
        /// Gets or sets the name of the custom field.
        /// </summary>
        public string Name
        {
            get { return this._name; }
            set { this._name = value; }
        }

        /// <summary>
        /// Gets or sets the value type of the custom field.
        /// </summary>
        public EkEnumeration.CustomAttributeValueTypes ValueType
        {
            get { return this._valuetype; }
            set { this._valuetype = value; }
        }

        /// <summary>
        /// Gets or sets the display type of the custom field.
        /// </summary>
        public EkEnumeration.ObjectPropertyDisplayTypes DisplayValueType
        {
            get { return this._displayvaluetype; }
            set { this._displayvaluetype = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the custom field is required.
        /// </summary>
        public bool Required
        {
            // Required is only a flag, and nothing in this class enforces it.
            get { return this._required; }
            set { this._required = value; }
        }

        /// <summary>
        /// Gets or sets the object type of the custom field.
        /// </summary>
        public EkEnumeration.CMSObjectTypes ObjectType
        {
            get { return this._objecttype; }
            set { this._objecttype = value; }
        }

        /// <summary>
        /// Gets or sets the validation type of the custom field.
        /// </summary>
        public long Validationtype
        {
            // Validationtype is a plain long rather than an enum, so any number is accepted here.
            get { return this._validationtype; }
            set { this._validationtype = value; }
        }

        /// <summary>
        /// Gets or sets the validation message of the custom field.
        /// </summary>
        public string ValidationMsg
        {
            get { return this._validationmsg; }
            set { this._validationmsg = value; }
        }

        /// <summary>
        /// Gets or sets the minimum value allowed by validation.
        /// </summary>
        public object ValidationMinValue
        {
            // This is typed as object, so no type or ordering is enforced against
            // ValidationMaxValue, and either one may be null.
            get { return this._validationminvalue; }
            set { this._validationminvalue = value; }
        }

        /// <summary>
        /// Gets or sets the maximum value allowed by validation.
        /// </summary>
        public object ValidationMaxValue
        {
            get { return this._validationmaxvalue; }
            set { this._validationmaxvalue = value; }
        }

        /// <summary>
        /// Gets or sets the personalization token of the custom field.
        /// </summary>
        public string PersonalizationToken
        {
            get { return this._personalizationtoken; }
            set { this._personalizationtoken = value; }
        }

        /// <summary>
        /// Gets or sets the default value of the custom field.
        /// </summary>
        public string DefaultValue
        {
            // The default value is stored as text whatever the ValueType is. Nothing here checks
            // it against the validation settings.
            get { return this._defaultvalue; }
            set { this._defaultvalue = value; }
        }

        /// <summary>
        /// Gets or sets the language of the custom field.
        /// </summary>
        public int ContentLanguage
        {
            // This defaults to 1033 unless assigned. SubscriberCustomFieldData uses the same
            // default.
            get { return this.m_intLanguage; }
            set { this.m_intLanguage = value; }
        }

        /// <summary>
        /// Gets or sets the select list used for validation.
        /// </summary>
        public string ValidationSelectList
        {
            // The select list is held as a single string, and this class applies no format or
            // separator to it.
            get { return this._validationselectlist; }
            set { this._validationselectlist = value; }
        }
    }
}
