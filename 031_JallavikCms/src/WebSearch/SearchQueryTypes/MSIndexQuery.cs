namespace Jallavik.Cms.WebSearch.SearchQueryTypes
{
    using System.Web;
    using Jallavik.Cms.WebSearch.SearchData;

    /// <summary>
    /// The query that MSIndexProvider sends to the index server: the content index dialect of
    /// CiQuery over the columns of a content result, for the request's language and page.
    /// </summary>
    public class MSIndexQuery : CiQuery
    {
        /// <summary>
        /// The columns of a content result.
        /// </summary>
        protected const string ContentColumns = "ContentID64,ContentLanguage,FolderID64,ContentType,EDescription,DocTitle,DocAuthor,DocLastAuthor,QuickLink,TaxCategory,Path,DocKeywords,Rank,Characterization,CMSSize,DateCreated,DateModified,FileName";

        public MSIndexQuery(ProviderSearchData searchReqData, HttpContext context)
            : base(searchReqData)
        {
            this.Columns = ContentColumns;
            this.LanguageID = searchReqData.LanguageId;
            this.CurrentPage = searchReqData.CurrentPage;
        }
    }

    /// <summary>
    /// The query of a map search: the content columns with the map position, address and date.
    /// </summary>
    public class MSIndexMapQuery : MSIndexQuery
    {
        public MSIndexMapQuery(ProviderSearchData searchReqData, HttpContext context)
            : base(searchReqData, context)
        {
            this.Columns = ContentColumns + ",MapLongitude,MapLatitude,MapAddress,MapDate";
        }
    }
}
