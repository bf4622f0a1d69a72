/*
 * Callback a pager raises with new PageInfo; InternalSearchController replays its last search when
 * it fires.
 */
namespace Jallavik.Cms.Framework.UI
{
    public delegate void PageChangedHandler(PageInfo pageInfo);
}
