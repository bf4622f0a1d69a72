/*
 * Base view contract: every presenter view can display an error message.
 */
namespace Jallavik.Cms.Sync.Presenters
{
    public interface ISyncView
    {
        void DisplayError(string message);
    }
}
