/*
 * Modes for presenting sync history: none, the list, one log's detail, or resolve.
 */
namespace Jallavik.Cms.Sync.Presenters
{
    public enum HistoryPresentationMode
    {
        None,
        List,
        Detail,
        Resolve
    }
}
