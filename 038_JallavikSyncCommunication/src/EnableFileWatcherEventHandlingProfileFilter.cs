using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{
    /// <summary> Filter for checking profile values against list of Enable File Watcher Event Handling properties</summary>
    internal static class EnableFileWatcherEventHandlingProfileFilter
    {
        /// <summary>
        /// filters EnableFileWatcherEventHandlingState list to find matches with massSync or allSync values
        /// </summary>
        /// <param name="enable">Bool value of eneable to compare with list enable property</param>
        internal static bool AlreadyExecutedForAllProfiles(bool enable)
        {
            // Both checks run under the same lock as AlreadyExecutedForProfile, so a list change
            // made elsewhere under this lock cannot interleave with the scan.
            lock (LoadBalanceSync.EnableFileWatcherEventHandlingStateSyncLock)
            {
                if (LoadBalanceSync.EnableFileWatcherEventHandlingState.Count > 0)
                {
                    // A match needs an entry recorded while no profiles were configured whose last
                    // value equals enable. A null ProfileIsNull or LastSetValue never matches.
                    if (LoadBalanceSync.EnableFileWatcherEventHandlingState
                        .Exists(p => p.ProfileIsNull != null && p.ProfileIsNull.Value && p.LastSetValue != null && p.LastSetValue == enable))
                    {
                        DebugWriter.MarkMethodCompletion("loadbalance");
                        return true;
                    }
                }
            }

            // Returns false for an empty list or when no entry matches, so the caller goes on to
            // apply the enable request.
            return false;
        }

        /// <summary> filters EnableFileWatcherEventHandlingState list to find matches with detail object</summary>
        /// <param name="enable">Bool value of eneable to compare with list enable property</param>
        /// <param name="detail">ILoadBalancingProfile object containing loadbalancer properties</param>
        internal static bool AlreadyExecutedForProfile(bool enable, ILoadBalancingProfile detail)
        {
            lock (LoadBalanceSync.EnableFileWatcherEventHandlingStateSyncLock)
            {
                if (LoadBalanceSync.EnableFileWatcherEventHandlingState.Count > 0)
                {
                    // An entry recorded with no profiles configured matches any detail. Otherwise
                    // matching follows MatchesProfile's server and path pairing.
                    if (LoadBalanceSync.EnableFileWatcherEventHandlingState
                        .Exists(p => p.MatchesProfile(enable, detail)))
                    {
                        DebugWriter.MarkMethodCompletion("loadbalance");
                        return true;
                    }
                }
            }

            // Returns false when the list is empty or no entry matches the given profile and
            // enable value.
            return false;
        }
    }
}
