/*
 * Describes one field-level criterion for an index search: the XPath to match, a value and a
 * second range value, how to compare them and which data type to treat them as. Every string
 * starts empty rather than null, so callers can read any property on a new instance without a null
 * check.
 */
namespace Jallavik.Cms.WebSearch.SearchData
{
    using System;

    public class IndexSearchFieldData
    {
        private string _XPath = "";
        private string _friendlyName = "";
        /// <summary>
        /// A new criterion compares as a String using Contains until DataType or SearchType is
        /// changed.
        /// </summary>
        private XMLDataType _dataType = XMLDataType.String;
        private XMLSearchRangeType _searchType = XMLSearchRangeType.Contains;
        private string _value = "";
        private string _rangeValue = "";
        public string XPath
        {
            get { return this._XPath; }
            set { this._XPath = value; }
        }
       
        public string Value
        {
            get { return this._value; }
            set { this._value = value; }
        }
        public string RangeValue
        {
            get { return this._rangeValue; }
            set { this._rangeValue = value; }
        }
        public XMLDataType DataType
        {
            get { return this._dataType; }
            set { this._dataType = value; }
        }
        public XMLSearchRangeType SearchType
        {
            get { return this._searchType; }
            set { this._searchType = value; }
        }
        public string FriendlyName
        {
            get { return this._friendlyName; }
            set { this._friendlyName = value; }
        }
        
    }
}
