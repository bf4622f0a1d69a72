/*
 * View contract for file sync. It holds a profile and its file tree, which Bind displays.
 */
using Jallavik.Cms.Sync.Client;

namespace Jallavik.Cms.Sync.Presenters
{
    public interface ISyncFilesView : ISyncView
    {
        Profile Data { get; set; }

        FileSyncNode Files { get; set; }

        void Bind();
    }
}
