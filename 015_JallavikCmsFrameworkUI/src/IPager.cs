/*
 * Pager contract that receives PageInfo from its owner and raises PageChanged back to it.
 */
namespace Jallavik.Cms.Framework.UI
{
    public interface IPager
    {
        event PageChangedHandler PageChanged;
        void SetPageInfo(PageInfo pageInfo);
    }
}
