/*
 * Carries the options of a web search request on top of SearchRequestBase. These include the
 * taxonomy operator, folder and directory filters, suggested results, synonyms, friends-only,
 * result format, document type, category, grouping, metadata filters and a map centre point.
 * Values are plain fields with defaults set at declaration or in the constructor, and nothing here
 * validates them.
 */
using System;
using Jallavik.Cms;
using Jallavik.Cms.WebSearch;
using System.Xml.Serialization;
namespace Jallavik.Cms.WebSearch.SearchData 
{
	[System.CLSCompliant(true)]
	public class SearchRequestData : SearchRequestBase
	{
        bool _isUserBasicSearch;
        TaxonomyOperator _taxOperator;
        string _customDirs;
		string _foldersToSearch;
        bool _includeBestBets;
        bool _searchSynonyms;
       bool _returnFriendsOnly;
		WebSearchResultType _searchResultType = WebSearchResultType.html;
		/// <summary>
		/// A public field rather than a property. It is not set by the constructor, so it stays
		/// null until assigned.
		/// </summary>
		public MetaData[] MetaDataNameList;
        string _category = "";
        SearchDocumentType _searchFor = SearchDocumentType.all;
        string _groupBy = "";
        /// <summary>
        /// CurrentLongitude reads and writes _centerPointX, and CurrentLatitude reads and writes
        /// _centerPointY.
        /// </summary>
        double _centerPointX = 0;
        double _centerPointY = 0;

        public SearchRequestData()
        {
            _customDirs = "";
            _taxOperator = TaxonomyOperator.or;
            _includeBestBets = false;
            _centerPointX = 0.0;
            _centerPointY = 0.0;
            _searchSynonyms = false;
            _returnFriendsOnly = false;
            _isUserBasicSearch = false;
			_foldersToSearch = "";
		}

        public bool IsUserBasicSearch
        {
            get { return _isUserBasicSearch; }
            set { _isUserBasicSearch = value; }
        }

        public TaxonomyOperator TaxOperator
        {
            get { return _taxOperator; }
            set { _taxOperator = value; }
        }

        public string CustomDirs
        {
            get { return _customDirs; }
            set { _customDirs = value; }
        }

        /// <summary>
        /// Exposes _foldersToSearch, which is "" by default.
        /// </summary>
        public string MultipleFolders
        {
            get { return _foldersToSearch; }
            set { _foldersToSearch = value; }
        }

        /// <summary>
        /// Backed by _includeBestBets, false by default.
        /// </summary>
        public bool IncludeSuggestedResults
        {
            get { return _includeBestBets; }
            set { _includeBestBets = value; }
        }

        //optional
        public bool SearchSynonyms
        {
            get { return _searchSynonyms; }
            set { _searchSynonyms = value; }
        }

        //optional
        public bool FriendsOnly
        {
            get { return _returnFriendsOnly; }
            set { _returnFriendsOnly = value; }
        }

		public WebSearchResultType SearchReturnType
		{
			get { return _searchResultType; }
			set { _searchResultType = value; }
		}
        public SearchDocumentType SearchFor
        {
            get { return _searchFor; }
            set { _searchFor = value; }
        }
        public string Category
        {
            get { return _category; }
            set { _category = value; }
        }

        public string GroupBy
        {
            get { return _groupBy; }
            set { _groupBy = value; }
        }

        public double CurrentLongitude
        {
            get { return _centerPointX; }
            set { _centerPointX = value; }
        }
        public double CurrentLatitude
        {
            get { return _centerPointY; }
            set { _centerPointY = value; }
        }

    }
	/// <summary>
	/// Declares no members of its own. It differs from SearchRequestData only as a distinct type.
	/// </summary>
	public class MapRequestData : SearchRequestData
	{
		
	}
}
