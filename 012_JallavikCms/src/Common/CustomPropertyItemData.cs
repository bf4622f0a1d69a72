/*
 * Holds one value of a custom property, a flag marking it as the default, and its own property and
 * language ids.
 */
namespace Jallavik.Cms.Common
{
    using System;

    [Serializable]
    public class CustomPropertyItemData
    {
        #region Constructors
        /// <summary>
        /// This is the only constructor, so every instance starts with a value and a default flag.
        /// PropertyId and LanguageId stay 0 until set, and CustomPropertyData.AddItem does not set
        /// them.
        /// </summary>
        public CustomPropertyItemData(object propertyValue, bool isDefault)
        {
            _PropertyValue = propertyValue;
            _IsDefault = isDefault;
        }
        #endregion

        #region Properties
        long _PropertyId;
        int _LanguageId;
        /// <summary>
        /// Typed as object, so value types are boxed and readers must cast back to the stored type.
        /// </summary>
        object _PropertyValue;
        bool _IsDefault;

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

        public bool IsDefault
        {
            get
            {
                return this._IsDefault;
            }

            set
            {
                this._IsDefault = value;
            }
        }
        #endregion
    }
}
