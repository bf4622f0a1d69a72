/*
 * Updates, in place, the message of a status entry already in the list, but only for the start,
 * end, failure, progress and transfer codes named in the switch. Any other code returns false
 * without searching. A true result tells SaveSyncInformation that no new entry is needed.
 */
namespace Jallavik.FileSync.Common {
    public static class StatusInfoListExtension
    {
        public static bool ReplaceExisting(this SyncStatusInfoList list, string statusInfoStr, string statusMessage, SyncStatusCode syncStatusCode)
        {
            var replaced = false;

            switch (syncStatusCode)
            {
                case SyncStatusCode.SyncDatabaseStarted:
                case SyncStatusCode.SyncDatabaseEnded:
                case SyncStatusCode.SyncDatabaseFailed:
                case SyncStatusCode.CloudDeploymentStarted:
                case SyncStatusCode.CloudDeploymentEnded:
                case SyncStatusCode.CloudDeploymentFailed:
                case SyncStatusCode.SyncDatabaseProgress:
                case SyncStatusCode.FileSyncProgress:
                case SyncStatusCode.DownloadingFiles:
                case SyncStatusCode.DownloadingFileHashes:
                case SyncStatusCode.UploadingFiles:
                case SyncStatusCode.UploadingFileHashes:
                case SyncStatusCode.UploadingFileAttributes:
                case SyncStatusCode.DownloadingFileAttributes:
                    // Matches on the string passed in, not on syncStatusCode itself, and Find
                    // takes only the first match. That entry keeps its date, type and error
                    // message.
                    var replacedSyncInfo = list.Find(syncStatusInfo => syncStatusInfo.StatusCode == statusInfoStr);
                    if (replacedSyncInfo != null)
                    {
                        replacedSyncInfo.StatusMessage = statusMessage;
                        replaced = true;
                    }
                    break;
                default:
                    break;
            }

            return replaced;
        }
    }
}
