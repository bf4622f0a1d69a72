/*
 * Describes typed attributes for product types, and per-entry values of those attributes.
 * ProductTypeAttributeData holds a name, display order, data type, status and default value, and
 * EntryAttributeData adds a current value, an attribute type ID and a version ID. Both value
 * setters run ValidateDefault against the stored data type and throw when it fails, while the
 * constructors assign fields directly and skip that check.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Exceptions;
using System;


namespace Jallavik.Cms.Commerce
{
    [Serializable]
    public class ProductTypeAttributeData
    {
        protected long _id;

        public ProductTypeAttributeData()
        {
        }

        /// <summary>
        /// Assigns straight to the fields, so defaultValue is stored without ValidateDefault
        /// running.
        /// </summary>
        public ProductTypeAttributeData(string name, int displayOrder, EkEnumeration.ProductTypeAttributeDataType dataType, object defaultValue, EkEnumeration.ProductTypeAttributeStatus activeStatus)
        {
            _name = name;
            _displayOrder = displayOrder;
            _dataType = dataType;
            _defaultValue = defaultValue;
            _activeStatus = activeStatus;
        }

        public long Id
        {
            get { return _id; }
            set { _id = value; }
        }
        protected string _name = "";
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }
        protected int _displayOrder = 1;
        public int DisplayOrder
        {
            get { return _displayOrder; }
            set { _displayOrder = value; }
        }
        protected EkEnumeration.ProductTypeAttributeDataType _dataType;
        public EkEnumeration.ProductTypeAttributeDataType DataType
        {
            get { return _dataType; }
            set { _dataType = value; }
        }
        protected object _defaultValue;
        public object DefaultValue
        {
            get
            {
                return _defaultValue;
            }
            // Checks against the current _dataType, so DataType should be set before DefaultValue;
            // changing DataType later does not recheck a value already stored.
            set
            {
                if (ValidateDefault(value, _dataType))
                {
                    _defaultValue = value;
                }
                else
                {
                    throw new Exception("Invalid data");
                }
            }
        }
        protected EkEnumeration.ProductTypeAttributeStatus _activeStatus;
        public EkEnumeration.ProductTypeAttributeStatus ActiveStatus
        {
            get { return _activeStatus; }
            set { _activeStatus = value; }
        }

        /// <summary>
        /// Returns true when the value fits the data type, either by its runtime type or by parsing
        /// its ToString() text. Checkbox accepts a bool or text such as "True" or "false", and Date
        /// accepts a DateTime or parseable date text. Number accepts decimal, int, long or float
        /// values, or text that decimal.TryParse reads, so "12" passes and "abc" fails. Any other
        /// data type accepts everything.
        /// </summary>
        protected bool ValidateDefault(object defaultValue, EkEnumeration.ProductTypeAttributeDataType dataType)
        {
            bool ret = false;
            switch (dataType)
            {
                // For the Checkbox, Date and Number cases a null value throws
                // NullReferenceException from GetType before any check is made.
                case EkEnumeration.ProductTypeAttributeDataType.Checkbox:
                    bool b;
                    if (defaultValue.GetType() == typeof(Boolean) || Boolean.TryParse(defaultValue.ToString(), out b))
                    {
                        ret = true;
                    }
                    break;
                case EkEnumeration.ProductTypeAttributeDataType.Date:
                    DateTime dt;
                    if (defaultValue.GetType() == typeof(DateTime) || DateTime.TryParse(defaultValue.ToString(), out dt))
                    {
                        ret = true;
                    }
                    break;
                case EkEnumeration.ProductTypeAttributeDataType.Number:
                    decimal d;
                    // A double is not in this type list, so it passes only if decimal.TryParse can
                    // read its text.
                    if (defaultValue.GetType() == typeof(decimal) ||
                        defaultValue.GetType() == typeof(int) ||
                        defaultValue.GetType() == typeof(long) ||
                        defaultValue.GetType() == typeof(float) ||
                        decimal.TryParse(defaultValue.ToString(), out d))
                    {
                        ret = true;
                    }
                    break;
                // Data types without a case of their own are accepted unchecked, and for them this
                // includes null.
                default:
                    ret = true;
                    break;
            }
            return ret;
        }
    }

    [Serializable]
    public class EntryAttributeData:ProductTypeAttributeData
    {
        private object _currentValue;
        private long _attributeTypeId = 0;
        private long _versionId = 0;
        private EntryAttributeData(string name, int displayOrder, EkEnumeration.ProductTypeAttributeDataType dataType, object defaultValue, EkEnumeration.ProductTypeAttributeStatus activeStatus)
            : base(name, displayOrder, dataType, defaultValue, activeStatus)
        {
        }
        public EntryAttributeData()
        {
        }

        /// <summary>
        /// Assigns fields directly, so neither currentValue nor defaultValue is validated. The
        /// default value is typed string here, unlike the object parameter on the base constructor.
        /// </summary>
        public EntryAttributeData(string name, long attributeTypeId, object currentValue, int displayOrder, EkEnumeration.ProductTypeAttributeDataType dataType, string defaultValue, EkEnumeration.ProductTypeAttributeStatus activeStatus)
        {
            _name = name;
            _attributeTypeId = attributeTypeId;
            _currentValue = currentValue;
            _displayOrder = displayOrder;
            _dataType = dataType;
            _defaultValue = defaultValue;
            _activeStatus = activeStatus;
        }
        public object CurrentValue
        {
            get
            {
                return _currentValue;
            }
            // Uses the same ValidateDefault rules as DefaultValue, keyed on _dataType, so the data
            // type must already be set.
            set
            {
                if (ValidateDefault(value, _dataType))
                {
                    _currentValue = value;
                }
                else
                {
                    throw new Exception("Invalid data");
                }
            }
        }
        public long AttributeTypeId
        {
            get { return _attributeTypeId; }
            set { _attributeTypeId = value; }
        }
        public long VersionId
        {
            get { return _versionId; }
            set { _versionId = value; }
        }
    }
}
