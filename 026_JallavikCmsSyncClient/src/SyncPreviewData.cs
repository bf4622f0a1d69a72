/*
 * Pairs the local and remote ChangeSet of a sync preview.
 */
namespace Jallavik.Cms.Sync.Client
{
    public class SyncPreviewData
    {
        public ChangeSet LocalChanges { get; set; }
        public ChangeSet RemoteChanges { get; set; }
    }
}
