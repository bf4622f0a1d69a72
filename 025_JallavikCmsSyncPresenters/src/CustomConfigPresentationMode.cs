/*
 * Modes for presenting a custom configuration: none, view or edit.
 */
namespace Jallavik.Cms.Sync.Presenters
{
    public enum CustomConfigPresentationMode
    {
        None,
        View,
        Edit
    }
}
