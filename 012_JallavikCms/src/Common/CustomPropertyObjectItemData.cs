/*
 * Holds one value of a property on an object, with its own object id, property id, object type and
 * language, all independent of any CustomPropertyObjectData that lists it.
 */
namespace Jallavik.Cms.Common
{
    using System;
    using Jallavik.Cms.Common;

    [Serializable]
    public class CustomPropertyObjectItemData
    {
        #region Constructors
        /// <summary>
        /// Leaves every member at its default: PropertyValue null, the ids and language 0, and the
        /// object type at the enum default.
        /// </summary>
        public CustomPropertyObjectItemData()
        {
        }
        /// <summary>
        /// Sets only the value; CustomPropertyObjectData.AddItem uses this constructor, so those
        /// items carry 0 ids until the caller sets them.
        /// </summary>
        public CustomPropertyObjectItemData(object propertyValue)
        {
            _PropertyValue = propertyValue;
        }
        #endregion

        #region Properties
        long _PropertyId;
        long _ObjectId;
        EkEnumeration.CustomPropertyObjectType _CmsObjectType;
        int _LanguageId;
        /// <summary>
        /// Typed as object, so readers must cast back to whatever type was stored.
        /// </summary>
        object _PropertyValue;

        public long ObjectId
        {
            get
            {
                return this._ObjectId;
            }

            set
            {
                this._ObjectId = value;
            }
        }

        public long PropertyId
        {
            get
            {
                return this._PropertyId;
            }

            set
            {
                this._PropertyId = value;
            }
        }

        public EkEnumeration.CustomPropertyObjectType CmsObjectType
        {
            get
            {
                return this._CmsObjectType;
            }

            set
            {
                this._CmsObjectType = value;
            }
        }

        public int LanguageId
        {
            get
            {
                return this._LanguageId;
            }

            set
            {
                this._LanguageId = value;
            }
        }

        public object PropertyValue
        {
            get
            {
                return this._PropertyValue;
            }

            set
            {
                this._PropertyValue = value;
            }
        }
        #endregion
    }
}
