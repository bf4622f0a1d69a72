/*
 * Extends the shared search request with settings for searching indexed fields, keeping every
 * inherited default from SearchRequestBase.
 */
namespace Jallavik.Cms.WebSearch.SearchData
{
    using System;

    [CLSCompliant(true)]
    public class IndexSearchRequestData : SearchRequestBase
    {
        private long _xmlConfigID;
        private IndexSearchType _indexSearchOperator;
        private string _indexSearchText;
        /// <summary>
        /// Public field with no initializer, so it is null until a caller assigns an array of field
        /// criteria.
        /// </summary>
        public IndexSearchFieldData[] IndexSearchFieldList;

        /// <summary>
        /// The base constructor runs first, so its defaults apply. This one then sets the operator
        /// to and and the config ID to 0, and leaves IndexSearchText null.
        /// </summary>
        public IndexSearchRequestData()
        {
            _indexSearchOperator = IndexSearchType.and;
            _xmlConfigID = 0;
        }

        public long XmlConfigID
        {
            get { return this._xmlConfigID; }
            set { this._xmlConfigID = value; }
        }

        public IndexSearchType IndexSearchOperator
        {
            get { return this._indexSearchOperator; }
            set { this._indexSearchOperator = value; }
        }

        public string IndexSearchText
        {
            get { return this._indexSearchText; }
            set { this._indexSearchText = value; }
        }
    }
}
