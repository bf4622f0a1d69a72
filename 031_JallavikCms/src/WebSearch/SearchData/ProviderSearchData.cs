/*
 * Carries the settings of a search request handed to a search provider: query text, paging,
 * ordering, folder scope, language, document and object type, and flags such as synonyms,
 * suggested results and XML search. It stands alone rather than deriving from SearchRequestBase,
 * and several defaults differ from that class. The order direction is the string DESC instead of
 * an enum, the page size starts at -1 instead of 0, and the folder and language properties are
 * spelled FolderId and LanguageId. The constructor gives every field except _isMap a value, so
 * strings start empty rather than null.
 */
namespace Jallavik.Cms.WebSearch.SearchData
{
    public class ProviderSearchData
    {
        private string _text;
        /// <summary>
        /// Internal rather than private, so code in the same assembly can fill it while
        /// PlainSearchText stays read-only to outside callers. It starts as an empty string.
        /// </summary>
        internal string _plainSearchText;
        private long _userid;
        private int _currentPage;

        private long _folderId;
        private int _languageId;
        private bool _isMap;
        private bool _enablePaging;
        private bool _recursive;
        private WebSearchOrder _oderBy;
        private string _customOderBy;
        private int _pageSize;
        private SearchDocumentType _docSearchFor;
        private string _orderDirection;
        private string _groupBy;
        private bool _isInWorkArea;
        private bool _includeSuggestedResults;
        private bool _searchSynonyms;
        private string _customDirs;
        private string _foldersToSearch;
        private TaxonomyOperator _taxOperator;
        private SearchForType _searchForType;
        private bool _enableXMLSearch;
        private bool _returnFriendsOnly;
        private string _category;

        private bool _isUserBasicSearch;

        public string SearchText
        {
            get { return _text; }
            set { _text = value; }

        }

        public string PlainSearchText
        {
            get { return _plainSearchText; }
        }
        public long UserId
        {
            get
            {
                return _userid;
            }
            set
            {
                _userid = value;
            }
        }
        public int CurrentPage
        {
            get
            {
                return _currentPage;
            }
            set
            {
                _currentPage = value;
            }
        }
        public long FolderId
        {
            get { return _folderId; }
            set { _folderId = value; }
        }
        public int LanguageId
        {
            get { return _languageId; }
            set { _languageId = value; }
        }
        /// <summary>
        /// IsMap is the only field the constructor does not set, so it starts at the bool default
        /// of false.
        /// </summary>
        public bool IsMap
        {
            get { return _isMap; }
            set { _isMap = value; }
        }
        public bool EnablePaging
        {
            get { return this._enablePaging; }
            set { this._enablePaging = value; }
        }
        public bool Recursive
        {
            get { return this._recursive; }
            set { this._recursive = value; }
        }
        public WebSearchOrder OrderBy
        {
            get { return this._oderBy; }
            set { this._oderBy = value; }
        }
        public string CustomOrderBy
        {
            get { return this._customOderBy; }
            set { this._customOderBy = value; }
        }
        public int PageSize
        {
            get { return this._pageSize; }
            set { this._pageSize = value; }
        }
        public SearchDocumentType SearchFor
        {
            get { return this._docSearchFor; }
            set { this._docSearchFor = value; }
        }
        /// <summary>
        /// Held as free text, not as the WebSearchOrderByDirection enum that SearchRequestBase
        /// uses. The constructor sets it to DESC alongside the default Rank ordering.
        /// </summary>
        public string OrderDirection
        {
            get { return this._orderDirection; }
            set { this._orderDirection = value; }
        }
        public string GroupBy
        {
            get { return this._groupBy; }
            set { this._groupBy = value; }
        }
        public bool IsInWorkarea
        {
            get { return this._isInWorkArea; }
            set { this._isInWorkArea = value; }
        }
        public bool IncludeSuggestedResults
        {
            get { return this._includeSuggestedResults; }
            set { this._includeSuggestedResults = value; }
        }
        public bool SearchSynonyms
        {
            get { return this._searchSynonyms; }
            set { this._searchSynonyms = value; }
        }
        public string CustomDirs
        {
            get { return this._customDirs; }
            set { this._customDirs = value; }
        }
        /// <summary>
        /// Backed by _foldersToSearch and stored as one string that starts empty, separate from the
        /// single FolderId.
        /// </summary>
        public string MultipleFolders
        {
            get { return this._foldersToSearch; }
            set { this._foldersToSearch = value; }
        }
        public TaxonomyOperator TaxOperator
        {
            get { return this._taxOperator; }
            set { this._taxOperator = value; }
        }
        public SearchForType SearchObjectType
        {
            get { return this._searchForType; }
            set { this._searchForType = value; }
        }
        public bool EnableXMLSearch
        {
            get { return this._enableXMLSearch; }
            set { this._enableXMLSearch = value; }
        }
        public bool FriendsOnly
        {
            get { return this._returnFriendsOnly; }
            set { this._returnFriendsOnly = value; }
        }
        public string Category
        {
            get { return this._category; }
            set { this._category = value; }
        }

        public bool IsUserBasicSearch
        {
            get { return this._isUserBasicSearch; }
            set { this._isUserBasicSearch = value; }
        }

        /// <summary>
        /// The default request is page 1 of a paged, recursive search from folder 0 for language
        /// 1033, ordered by Rank in DESC direction, over all document types and Content objects,
        /// with taxonomy terms combined by or. Synonyms, suggested results, XML search and
        /// friends-only filtering are off.
        /// </summary>
        public ProviderSearchData()
        {
            _languageId = 1033;
            _folderId = 0;
            _currentPage = 1;
            _userid = 0;
            _text = "";
            _enablePaging = true;
            _recursive = true;
            _oderBy = WebSearchOrder.Rank;
            _customOderBy = "";
            _orderDirection = "DESC";
            _groupBy = "";
            _docSearchFor = SearchDocumentType.all;
            // A new instance starts at -1, not the 0 that SearchRequestBase starts at, so the two
            // classes do not begin with matching page sizes.
            _pageSize = -1;
            _isInWorkArea = false;
            _customDirs = "";
            _taxOperator = TaxonomyOperator.or;
            _includeSuggestedResults = false;
            _plainSearchText = "";
            _searchForType = SearchForType.Content;
            _searchSynonyms = false;
            _enableXMLSearch = false;
            _returnFriendsOnly = false;
            _category = "";
            _isUserBasicSearch = false;
            _foldersToSearch = "";
        }
    }

    /// <summary>
    /// Adds no members, so it carries exactly the properties and constructor defaults of
    /// ProviderSearchData, and its implicit constructor runs the base one.
    /// </summary>
    public class ProviderSearchPropertyData : ProviderSearchData
    {
    }
}
