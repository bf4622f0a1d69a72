/*
 * Holds the inputs for an index search: which search type to run, the content, language or folder
 * to match, and the catalog to query.
 */
namespace Jallavik.Sync.SyncServices.MSIndexService
{
    public class SearchParam
    {
        public SearchParam()
        { 
        }

        private long _folderId;

        public long FolderId
        {
            get { return _folderId; }
            set { _folderId = value; }
        }

        private long _contentId;

        public long ContentId
        {
            get { return _contentId; }
            set { _contentId = value; }
        }

        private int _contentLanguage;

        public int ContentLanguage
        {
            get { return _contentLanguage; }
            set { _contentLanguage = value; }
        }

        /// <summary>
        /// The search type selects the query. ContentId and ContentLanguage feed the content
        /// queries, and FolderId feeds the folder query.
        /// </summary>
        private SearchPublicPrivateType _searchType;

        public SearchPublicPrivateType SearchType
        {
            get { return _searchType; }
            set { _searchType = value; }
        }

        private string _catalogName;

        /// <summary>
        /// This value is used as the Data Source of the index connection.
        /// </summary>
        public string Catalog
        {
            get { return _catalogName; }
            set { _catalogName = value; }
        }

    }
}
