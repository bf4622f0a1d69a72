/*
 * View contract for the sync preview. Presenters set the preview data, direction and preview type,
 * then call Bind, and report errors through DisplayError.
 */
using Jallavik.Cms.Sync.Client;
using Jallavik.Cms.Sync.Presenters;
using Jallavik.FileSync.Common;

namespace Jallavik.Cms.Sync
{
    public interface ISyncPreviewView : ISyncView
    {
        SyncPreviewData Data { get; set; }

        SyncClientSyncDirection Direction { get; set; }

        SyncPreviewType PreviewType { get; set; }

        void Bind();
    }
}
