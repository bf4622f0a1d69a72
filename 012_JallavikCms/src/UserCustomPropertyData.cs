/*
 * Describes one custom property that can be attached to users: its name, whether it is required,
 * how its value is typed and displayed, and the validation rule, message, script call, range and
 * selection list that go with it. Most members are field-backed properties; ObjectType is fixed
 * and has no setter, and the obsolete ID forwards to the inherited Id.
 */
using System;
using System.ComponentModel;
using Jallavik.Cms.Common;

namespace Jallavik.Cms
{
    [Serializable]
    public class UserCustomPropertyData : CmsData<UserCustomPropertyData>
    {
        private string m_strName = "";
        private EkEnumeration.CMSObjectTypes m_emObjectType = EkEnumeration.CMSObjectTypes.UserCustomProperty;
        private long m_lID;
        private bool m_bRequired = false;
        private EkEnumeration.ObjectPropertyValueTypes m_emObjPropertyValueType;
        private EkEnumeration.ObjectPropertyDisplayTypes m_emObjPropertyDispValueType;
        /// <summary>
        /// The validation type is a plain int, not an enumeration, so any number is accepted here.
        /// </summary>
        private int m_emObjPropertyValidationType;
        private string m_strValidationJSCall = "";
        private string m_strValidationMsg = "";
        /// <summary>
        /// ContentLanguage defaults to language ID 1033 until a caller sets it.
        /// </summary>
        private int m_intLanguage = 1033;
        /// <summary>
        /// Min and max are untyped objects that start null; this class does no comparison or type
        /// check between them and PropertyValueType.
        /// </summary>
        private object m_minvalue;
        private object m_maxvalue;
        private string m_strSelectedList = "";


        /// <summary>
        /// Permanent unique identifier for this user custom Property.  Do not change arbitrarily.
        /// </summary>
        [Obsolete("Deprecated in 8.5.  Use Id.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public long ID
        {
            // Reads and writes the inherited Id, so ID and Id always agree and no separate field
            // backs this property.
            get { return this.Id; }
            set { this.Id = value; }
        }

        /// <summary>
        /// Name for this user custom Property.
        /// </summary>
        public string Name
        {
            get { return (this.m_strName); }
            set { this.m_strName = value; }
        }


        public bool Required
        {
            get { return (this.m_bRequired); }
            set { this.m_bRequired = value; }
        }

        public EkEnumeration.CMSObjectTypes ObjectType
        {
            // Always returns UserCustomProperty, whatever any field holds, and cannot be assigned.
            get { return EkEnumeration.CMSObjectTypes.UserCustomProperty; }
        }

        public string PropertyValidationJSCall
        {
            get { return (this.m_strValidationJSCall); }
            set { this.m_strValidationJSCall = value; }
        }    // JavaScript validation

        public EkEnumeration.ObjectPropertyValueTypes PropertyValueType
        {
            get { return (this.m_emObjPropertyValueType); }
            set { this.m_emObjPropertyValueType = value; }
        }
        public EkEnumeration.ObjectPropertyDisplayTypes PropertyDisplayValueType
        {
            get { return (this.m_emObjPropertyDispValueType); }
            set { this.m_emObjPropertyDispValueType = value; }
        }
        public int PropertyValidationType
        {
            get { return (this.m_emObjPropertyValidationType); }
            set { this.m_emObjPropertyValidationType = value; }
        }
        public string PropertyValidationMessage
        {
            get { return (this.m_strValidationMsg); }
            set { this.m_strValidationMsg = value; }
        }
        public int ContentLanguage
        {
            get { return (this.m_intLanguage); }
            set { this.m_intLanguage = value; }
        }
        public object PropertyValidationMinVal
        {
            get { return (this.m_minvalue); }
            set { this.m_minvalue = value; }
        }
        public object PropertyValidationMaxVal
        {
            get { return (this.m_maxvalue); }
            set { this.m_maxvalue = value; }
        }
        /// <summary>
        /// The selection list is held as one string; its format is left to the code that reads it.
        /// </summary>
        public string PropertyValidationSelectList
        {
            get { return (this.m_strSelectedList); }
            set { this.m_strSelectedList = value; }
        }
    }
}
