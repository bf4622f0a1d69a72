/*
 * Holds one field description as seven independent string properties with no validation or
 * defaults, so every value is null until a caller assigns it, and nothing in the class ties the
 * values to each other.
 */
namespace Jallavik.Cms.Search.Compatibility
{
    public class XmlFieldData
    {
        private string _name;
        private string _dataType;
        private string _baseType;
        private string _xpath;
        private string _title;
        private string _indexed;
        private string _friendlyName;

        public string Name
        {
            get { return this._name; }
            set { this._name = value; }
        }

        public string DataType
        {
            get { return this._dataType; }
            set { this._dataType = value; }
        }

        public string BaseType
        {
            get { return this._baseType; }
            set { this._baseType = value; }
        }

        public string XPath
        {
            get { return this._xpath; }
            set { this._xpath = value; }
        }

        public string Title
        {
            get { return this._title; }
            set { this._title = value; }
        }

        /// <summary>
        /// Indexed is kept as text rather than a bool, so callers compare or parse the string
        /// themselves, and it stays null when never set.
        /// </summary>
        public string Indexed
        {
            get { return this._indexed; }
            set { this._indexed = value; }
        }

        public string FriendlyName
        {
            get { return this._friendlyName; }
            set { this._friendlyName = value; }
        }
    }
}
