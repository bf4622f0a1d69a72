/*
 * Modes for presenting a profile: none, add, edit, delete or view.
 */
namespace Jallavik.Cms.Sync.Presenters
{
    public enum ProfilePresentationMode
    {
        None,
        Add,
        Edit,
        Delete,
        View
    }
}
