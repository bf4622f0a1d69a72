namespace Jallavik.Sync.Communication.SyncStatus
{
    /// <summary>
    /// Describes the status of a sync client's file change
    /// </summary>
    public enum ChangeStatus
    {
        /// <summary>
        /// Values are implicit by position, 0 to 5; reordering renumbers them.
        /// </summary>
        Deleting,
        Deleted,
        Uploaded,
        Uploading,
        Downloaded,
        Downloading
    }
}
