/*
 * Describes one custom property definition: its name, data type, the kind of CMS object it applies
 * to, language, editable and enabled flags, a style type and a list of item values. The full
 * constructor sets only the name, data type, object type and language. PropertyId stays 0, both
 * flags stay false and the style stays at its enum default until the setters assign them. AddItem
 * appends CustomPropertyItemData entries to the same list the Items property returns, so entries
 * added either way end up in one ordered list.
 */
namespace Jallavik.Cms.Common
{
    using System;
    using System.Collections.Generic;

    [Serializable]
    public class CustomPropertyData
    {
        #region Constructors
        public CustomPropertyData()
        {
        }
        public CustomPropertyData(string propertyName, EkEnumeration.CustomPropertyItemDataType propertyDataType, EkEnumeration.CustomPropertyObjectType cmsObjectType, int languageId)
        {
            _PropertyName = propertyName;
            _CmsObjectType = cmsObjectType;
            _LanguageId = languageId;
            _PropertyDataType = propertyDataType;
        }
        #endregion

        #region Properties
        /// <summary>
        /// Stays 0 from both constructors; only the setter gives it a value.
        /// </summary>
        long _PropertyId;
        EkEnumeration.CustomPropertyObjectType _CmsObjectType;
        int _LanguageId;
        string _PropertyName;
        Jallavik.Cms.Common.EkEnumeration.CustomPropertyItemDataType _PropertyDataType;
        /// <summary>
        /// Starts as an empty list so AddItem works on a new instance without Items being set
        /// first.
        /// </summary>
        List<CustomPropertyItemData> _Items = new List<CustomPropertyItemData>();
        bool _IsEditable;
        bool _IsEnabled;
        Jallavik.Cms.Common.EkEnumeration.CustomPropertyStyleType _PropertyStyleType;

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

        public List<CustomPropertyItemData> Items
        {
            get
            {
                return this._Items;
            }

            // Replaces the list AddItem appends to, keeping the caller's reference, so later
            // AddItem calls also change the caller's list.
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
        /// Each call appends a new entry, even for a value already present, and nothing stops
        /// several entries from having isDefault true.
        /// </summary>
        public void AddItem(object value, bool isDefault)
        {
            _Items.Add(new CustomPropertyItemData(value, isDefault));
        }
        #endregion
    }
}
