/*
 * Which search last ran; pager_PageChanged replays it, and None, the zero default, replays
 * nothing.
 */
namespace Jallavik.Cms.Framework.UI
{
    public enum SearchType
    {
        None,
        Basic,
        Advanced,
        XmlSearch
    }
}
