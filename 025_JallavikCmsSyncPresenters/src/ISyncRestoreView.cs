/*
 * View contract for restores. The presenter sets a file tree, then Bind shows it.
 */
using Jallavik.Cms.Sync.Client;

namespace Jallavik.Cms.Sync.Presenters
{
    public interface ISyncRestoreView : ISyncView
    {
        FileSyncNode Files { get; set; }

        void Bind();
    }
}
