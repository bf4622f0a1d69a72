/*
 * Implemented by controllers that accept pagers, as InternalSearchController does.
 */
namespace Jallavik.Cms.Framework.UI
{
    public interface IPageable
    {
        void AddPager(IPager pager);
    }
}
