/*
 * Lists the document kinds a search can target; values 0 to 6 follow WebSearchFor's numbering.
 */
namespace Jallavik.Cms.WebSearch
{
    public enum SearchDocumentType
    {
        all=0,
        html=1,
        documents=2,
        images=3,
        multiMedia=4,
        discussionForum=5,
        tags=6,
        products = 7,
        pageBuilder = 8
    }
}
