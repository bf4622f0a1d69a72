namespace Jallavik.Sync.Communication
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.IO;
    using System.Net;

    using Jallavik.FileSync.Common;

    /// <summary>
    /// Contains logic about how to determine if a FileSystemWatcher instance is watching one of the labeled folders as per LoadBalancingProfile object
    /// </summary>
    internal static class FileWatcherFolderMatcher
    {
        /// <summary>
        /// Checks whether the watcher's folder is one of, lies within, or holds one of the profile's syncing folders of the given source.
        /// </summary>
        /// <param name="watcherFilePath">The file system watcher's folder.</param>
        /// <param name="detail">The load balancing profile object.</param>
        /// <param name="pathType">Type of path you are interested in.</param>
        /// <returns>True if matched. False otherwise.</returns>
        private static bool WatcherPathMatches(
            string watcherFilePath,
            ILoadBalancingProfile detail,
            SyncedPathSource pathType)
        {
            // Paths are lowercased here and the caller lowercases the watcher path, so the
            // comparison ignores case.
            List<string> syncingPaths = detail.SyncingFolders
                .Where(p => !string.IsNullOrEmpty(p.Path) && p.PathSource == pathType)
                .Select(p => p.Path.ToLower()).ToList();

            for (int i = 0; i < syncingPaths.Count; i++)
            {
                if (watcherFilePath == syncingPaths[i])
                {
                    return true;
                }
                else
                {
                    // Matches when both paths name the same folder or one lies within the other.
                    // For example, a watcher on c:\a matches the syncing paths c:\a\ and c:\a\b,
                    // and a watcher on c:\a\b matches the syncing path c:\a, but a watcher on
                    // c:\ab matches none of them.
                    string syncingRoot = syncingPaths[i].TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
                    string watcherRoot = watcherFilePath.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
                    if (watcherRoot.StartsWith(syncingRoot, StringComparison.Ordinal) ||
                        syncingRoot.StartsWith(watcherRoot, StringComparison.Ordinal))
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Method verifies if the {SyncSendingPath/SyncReceivingPath} from profile matches this watcher's location
        /// </summary>
        /// <param name="watcher">File System Watcher instance</param>
        /// <param name="detail">Load Balancing Profile instance</param>
        /// <returns>True if matched. False otherwise.</returns>
        internal static bool Matches(FileSystemWatcher watcher, ILoadBalancingProfile detail)
        {
            // With no profile, every watcher matches. Otherwise the watcher's UI workstation paths
            // are checked on the receiving server and its device paths on the sending server.
            bool ret1 =
                (detail != null)
                ? ((string.Compare(Dns.GetHostName(), detail.SyncReceivingServerName, true) == 0 &&
                    WatcherPathMatches(watcher.Path.ToLower(), detail, SyncedPathSource.UiWorkstation)) ||
                    (string.Compare(Dns.GetHostName(), detail.SyncSendingServerName, true) == 0 &&
                    WatcherPathMatches(watcher.Path.ToLower(), detail, SyncedPathSource.Device)))
                : true;

            // Matches when a work queue folder equals the watcher path, contains it, or is
            // contained in it, ignoring case. An empty folder list gives no match.
            bool ret2 =
                (detail != null)
                ? ((detail.LBWorkQueueUniqueFolders.Count > 0)
                        ? detail.LBWorkQueueUniqueFolders.Exists(
                                                        p =>
                                                            string.Compare(watcher.Path, p, true) == 0 ||
                                                            watcher.Path.ToLower().IndexOf(p.ToLower()) > -1 ||
                                                            p.ToLower().IndexOf(watcher.Path.ToLower()) > -1)
                          : false)
                : true;

            // Either test is enough to match.
            return ret1 || ret2;
        }
    }
}
