/*
 * Carries a custom property as applied to one CMS object: the object id, property id, object type,
 * language, name, data type, flags, style and a list of values. Compared with CustomPropertyData,
 * it adds ObjectId and ObjectPropertyId. Its items are CustomPropertyObjectItemData entries, which
 * hold a value but no default flag. The four-argument constructor fills the object, language,
 * property and object type; every other member keeps its default until a setter assigns it.
 */
namespace Jallavik.Cms.Common
{
    using System;
    using System.Collections.Generic;

    [Serializable]
    public class CustomPropertyObjectData
    {
        #region Constructors
        public CustomPropertyObjectData()
        {
        }
        /// <summary>
        /// Arguments arrive as object, language, property, then object type, which differs from the
        /// field order. Swapping objectId and PropertyId still compiles, since both are long.
        /// </summary>
        public CustomPropertyObjectData(long objectId, int languageId, long PropertyId, EkEnumeration.CustomPropertyObjectType cmsObjectType)
        {
            _ObjectId = objectId;
            _LanguageId = languageId;
            _CmsObjectType = cmsObjectType;
            _PropertyId = PropertyId;
        }
        #endregion

        #region Properties
        /// <summary>
        /// A separate id from both PropertyId and ObjectId; neither constructor sets it, so it is 0
        /// until assigned.
        /// </summary>
        long _ObjectPropertyId;
        long _ObjectId;
        EkEnumeration.CustomPropertyObjectType _CmsObjectType;
        int _LanguageId;
        long _PropertyId;
        string _PropertyName;
        Jallavik.Cms.Common.EkEnumeration.CustomPropertyItemDataType _PropertyDataType;
        /// <summary>
        /// Starts empty so AddItem works at once; the Items setter replaces this reference, and
        /// AddItem then appends to the new list.
        /// </summary>
        List<CustomPropertyObjectItemData> _Items = new List<CustomPropertyObjectItemData>();
        bool _IsEditable;
        bool _IsEnabled;
        Jallavik.Cms.Common.EkEnumeration.CustomPropertyStyleType _PropertyStyleType;

		public long ObjectPropertyId
        {
            get
            {
                return this._ObjectPropertyId;
            }

            set
            {
                this._ObjectPropertyId = value;
            }
        }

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

        public string PropertyName
        {
            get
            {
                return this._PropertyName;
            }

            set
            {
                this._PropertyName = value;
            }
        }

        public Jallavik.Cms.Common.EkEnumeration.CustomPropertyItemDataType PropertyDataType
        {
            get
            {
                return this._PropertyDataType;
            }

            set
            {
                this._PropertyDataType = value;
            }
        }

        public List<CustomPropertyObjectItemData> Items
        {
            get
            {
                return this._Items;
            }

            set
            {
                this._Items = value;
            }
        }

        public bool IsEditable
        {
            get
            {
                return this._IsEditable;
            }

            set
            {
                this._IsEditable = value;
            }
        }

        public bool IsEnabled
        {
            get
            {
                return this._IsEnabled;
            }

            set
            {
                this._IsEnabled = value;
            }
        }

        public Jallavik.Cms.Common.EkEnumeration.CustomPropertyStyleType PropertyStyleType
        {
            get
            {
                return this._PropertyStyleType;
            }

            set
            {
                this._PropertyStyleType = value;
            }
        }
        #endregion

        #region Methods

        /// <summary>
        /// The new item gets only the value; its ObjectId, PropertyId, CmsObjectType and LanguageId
        /// are not copied from this object and stay at their defaults. Adding the same value twice
        /// gives two entries.
        /// </summary>
        public void AddItem(object value)
        {
            _Items.Add(new CustomPropertyObjectItemData(value));
        }
        #endregion
    }
}
