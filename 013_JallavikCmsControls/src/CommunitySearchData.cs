/*
 * Carries a search type and a search text as two public string fields, both set by its
 * constructor.
 */
namespace Jallavik.Cms.Controls
{
    public class CommunitySearchData
    {
        public string searchType;
        public string searchText;

        public CommunitySearchData(string searchtype, string searchtext, bool iscustom, string customdatatype)
        {
            searchType = searchtype;
            searchText = searchtext;
        }
    }
}
