/*
 * Decides whether a batch of file sync results contains failed changes, separately for remote and
 * local sessions. CommonConfig.EnableFileSyncHashMode selects the statistics type: hash-mode
 * results use the Extended statistics, otherwise classic ones, and only that one kind is inspected
 * per call. A method reports failure when any session has ChangesFailed above zero.
 */
using System.Collections.Generic;
using Microsoft.Synchronization;
using Microsoft.Synchronization.Extended;


namespace Jallavik.Sync.Communication
{
    using Jallavik.FileSync.Common;
    using Jallavik.FileSync.Framework;
    
    internal static class FileSyncFailureDetectionHelper
    {
        /// <summary>
        /// Returns true at the first remote session with a nonzero ChangesFailed count, and false
        /// when there are no sessions or every count is zero.
        /// </summary>
        internal static bool DidRemoteFileSyncFail(List<FileSyncResult> fileSyncResults)
        {
            bool fileSyncFailed = false;

            //
            // Segregate remote session stats corresponding to hash mode and classic mode sync sessions.
            //
            if (CommonConfig.EnableFileSyncHashMode())
            {
                // In hash mode only the Extended remote statistics are gathered, so classic
                // statistics in the same results are ignored.
                List<Microsoft.Synchronization.Extended.SyncSessionStatistics> remoteSessionStats = FileSyncResult.GetAllHashModeRemoteSessionStats(fileSyncResults);

                if (remoteSessionStats.Count > 0)
                {
                    for (int cntr = 0; cntr < remoteSessionStats.Count; cntr++)
                    {
                        if (remoteSessionStats[cntr].ChangesFailed > 0)
                        {
                            fileSyncFailed = true;
                            // One failed session is enough, so the scan stops at the first one.
                            break;
                        }
                    }
                }
            }
            else
            {
                // Classic mode reads the base library's session statistics type instead, and this
                // check follows the same rule.
                List<Microsoft.Synchronization.SyncSessionStatistics> remoteSessionStats = FileSyncResult.GetAllClassicRemoteSessionStats(fileSyncResults);

                if (remoteSessionStats.Count > 0)
                {
                    for (int cntr = 0; cntr < remoteSessionStats.Count; cntr++)
                    {
                        if (remoteSessionStats[cntr].ChangesFailed > 0)
                        {
                            fileSyncFailed = true;
                            break;
                        }
                    }
                }
            }

            return fileSyncFailed;

        }

        /// <summary>
        /// Mirrors DidRemoteFileSyncFail but reads the local session statistics.
        /// </summary>
        internal static bool DidLocalFileSyncFail(List<FileSyncResult> fileSyncResults)
        {
            bool fileSyncFailed = false;

            //
            // Segregate local session stats corresponding to hash mode and classic mode sync sessions.
            //
            if (CommonConfig.EnableFileSyncHashMode())
            {
                // Hash mode again restricts the check to Extended statistics, here from the local
                // side.
                List<Microsoft.Synchronization.Extended.SyncSessionStatistics> localSessionStats = FileSyncResult.GetAllHashModeLocalSessionStats(fileSyncResults);

                if (localSessionStats.Count > 0)
                {
                    for (int cntr = 0; cntr < localSessionStats.Count; cntr++)
                    {
                        if (localSessionStats[cntr].ChangesFailed > 0)
                        {
                            fileSyncFailed = true;
                            break;
                        }
                    }
                }
            }
            else
            {
                // Classic local statistics are scanned in the same way when hash mode is off.
                List<Microsoft.Synchronization.SyncSessionStatistics> localSessionStats = FileSyncResult.GetAllClassicLocalSessionStats(fileSyncResults);

                if (localSessionStats.Count > 0)
                {
                    for (int cntr = 0; cntr < localSessionStats.Count; cntr++)
                    {
                        if (localSessionStats[cntr].ChangesFailed > 0)
                        {
                            fileSyncFailed = true;
                            break;
                        }
                    }
                }

            }

            // Stays false when the statistics list is empty, so a run with no sessions never
            // counts as failed.
            return fileSyncFailed;

        }

    }
}
