/*
 * Base request for the web search layer, gathering the query text, folder scope, ordering, paging,
 * language, user and the provider that runs it. Its constructor sets a default for every field
 * except _maxResults, which has an inline value of 250. Derived requests such as
 * IndexSearchRequestData inherit these defaults before adding their own. Weights is the only
 * property that copies data in and out instead of exposing a field directly.
 */
namespace Jallavik.Cms.WebSearch.SearchData
{
    using System;
    using System.Collections.Generic;

    [CLSCompliant(true)]
    public class SearchRequestBase
    {
        private string _searchText;
        private long _folderID;
        private bool _recursive;
        private WebSearchOrder _searchOrder;
        private string _customSearchOrder;
        private WebSearchOrderByDirection _orderDirection;
        private WebSearchType _searchType;
        private SearchForType _searchForType ;
        /// <summary>
        /// Internal so that code in the same assembly can set it, while PlainSearchText exposes it
        /// read-only. It starts empty.
        /// </summary>
        internal string _plainSearchText;
        /// <summary>
        /// Created once in the constructor and never replaced. The Weights setter clears and
        /// refills this same list.
        /// </summary>
        private List<double> _weights;
        private int _currentPage;
        private int _languageID;
        /// <summary>
        /// This is the only field with an inline initializer. MaxResults is marked obsolete in
        /// favour of PageSize but still stores and returns this value.
        /// </summary>
        private int _maxResults = 250;
        private int _pageSize;
        private long _userid;

        private bool _enablePaging;
        private string _providerName;

        public SearchRequestBase()
        {
            _searchText = "";
            _folderID = 0;
            _recursive = true;
            _searchOrder = WebSearchOrder.Rank;
            _customSearchOrder = "";
            _orderDirection = WebSearchOrderByDirection.Descending;
            _currentPage = 1;
            _languageID = 1033;
            _enablePaging = true;
            // ProviderName takes the value of Utils.DialectIndexProvider at construction time.
            // Because strings are immutable, later changes to that value do not affect an existing
            // request.
            _providerName = Utils.DialectIndexProvider;

            // A new request starts with PageSize 0 while EnablePaging is true, whereas
            // ProviderSearchData starts at -1.
            _pageSize = 0;
            _userid = 0;
            _searchType = WebSearchType.and;
            _searchForType = SearchForType.Content;
            _plainSearchText = "";
            _weights = new List<double>();
        }

        public string SearchText
        {
            get { return this._searchText; }
            set { this._searchText = value; }
        }
        [Obsolete("Max results is not recommended use page size")]
        public int MaxResults
        {
            get { return this._maxResults; }
            set { this._maxResults = value; }
        }
        public long FolderID
        {
            get { return this._folderID; }
            set { this._folderID = value; }
        }
        public bool Recursive
        {
            get { return this._recursive; }
            set { this._recursive = value; }
        }
        public WebSearchOrder OrderBy
        {
            get { return this._searchOrder; }
            set { this._searchOrder = value; }
        }
        public string CustomOrderBy
        {
            get { return this._customSearchOrder; }
            set { this._customSearchOrder = value; }
        }
        public WebSearchOrderByDirection OrderDirection
        {
            get { return this._orderDirection; }
            set { this._orderDirection = value; }
        }
        public WebSearchType SearchType
        {
            get { return this._searchType; }
            set { this._searchType = value; }

        }
        public SearchForType SearchObjectType
        {
            get { return this._searchForType; }
            set { this._searchForType = value; }
        }
        public string PlainSearchText
        {
            get
            {
                return _plainSearchText;
            }
        }
        /// <summary>
        /// The getter builds a new array from the list each time, so editing the returned array
        /// leaves the request unchanged. The setter clears the list and then copies each element in
        /// order, so setting {0.5, 2.0} and reading it back yields a fresh two-element array {0.5,
        /// 2.0}. The value must not be null, because value.Length is read after the list is
        /// cleared.
        /// </summary>
        public double[] Weights
        {
            get { return this._weights.ToArray(); }
            set {

                this._weights.Clear();
                for (int i = 0; i < value.Length; i++)
                {
                    this._weights.Add(value[i]);
                }
            }
        }
        public int CurrentPage
        {
            get { return this._currentPage; }
            set { this._currentPage = value; }
        }
        public int LanguageID
        {
            get { return this._languageID; }
            set { this._languageID = value; }
        }
        public int PageSize
        {
            get { return this._pageSize; }
            set { this._pageSize = value; }
        }
        public long UserId 
        {
            get { return this._userid; }
            set { this._userid = value; }
        }
        public bool EnablePaging
        {
            get { return this._enablePaging; }
            set { this._enablePaging = value; }
        }

        public string ProviderName
        {
            get { return this._providerName; }
            set { this._providerName = value; }
        }
    }
}
