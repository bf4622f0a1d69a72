/*
 * Records the last enable value applied for file watcher event handling and the profile it was
 * applied to, and decides whether a new request repeats it. A request matches when LastSetValue
 * equals the requested value and either ProfileIsNull is true or the stored profile shares a
 * server-and-path endpoint with the requested one.
 */
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{
    /// <summary>stores the last value set for enable file watcher event handling, and the load balance profile for which it was processed</summary>
    public class EnableFileWatcherEventHandlingState
    {
        /// <summary>
        /// Last value set for enable file watcher event handling
        /// </summary>
        public bool? LastSetValue { get; set; }

        /// <summary>
        /// GetSetting(Constants.LOAD_BALANCE_PROFILES_NODE_NAME) == null
        /// </summary>
        public bool? ProfileIsNull { get; set; }

        /// <summary>
        /// Load balance profile
        /// </summary>
        public ILoadBalancingProfile Profile { get; set; }

        /// <summary>
        /// Returns true only when LastSetValue equals enable; a null LastSetValue never matches.
        /// </summary>
        public bool MatchesProfile(bool enable, ILoadBalancingProfile detail)
        {
            // An entry flagged ProfileIsNull matches any detail, even a null one, as long as the
            // value agrees.
            if (ProfileIsNull != null && ProfileIsNull.Value)
            {
                if (LastSetValue != null && LastSetValue == enable)
                {
                    return true;
                }
            }

            // Without both a stored profile and a detail, only the ProfileIsNull branch can match.
            if (Profile != null && detail != null)
            {
                // Four pairings are tried, each comparing server name and site path
                // case-insensitively. Here sending is compared with sending: stored "SRV1" and
                // "C:\Site" match detail "srv1" and "c:\site".
                if (string.Compare(Profile.SyncSendingServerName, detail.SyncSendingServerName, true) == 0
                    && string.Compare(Profile.SyncSendingSitePhysicalPath, detail.SyncSendingSitePhysicalPath, true) == 0)
                {
                    if (LastSetValue != null && LastSetValue == enable)
                    {
                        return true;
                    }
                }
                // The stored sending endpoint is compared with the detail's receiving endpoint.
                if (string.Compare(Profile.SyncSendingServerName, detail.SyncReceivingServerName, true) == 0
                    && string.Compare(Profile.SyncSendingSitePhysicalPath, detail.SyncReceivingSitePhysicalPath, true) == 0)
                {
                    if (LastSetValue != null && LastSetValue == enable)
                    {
                        return true;
                    }
                }
                // Receiving is compared with receiving.
                if (string.Compare(Profile.SyncReceivingServerName, detail.SyncReceivingServerName, true) == 0
                    && string.Compare(Profile.SyncReceivingSitePhysicalPath, detail.SyncReceivingSitePhysicalPath, true) == 0)
                {
                    if (LastSetValue != null && LastSetValue == enable)
                    {
                        return true;
                    }
                }
                // The stored receiving endpoint is compared with the detail's sending endpoint.
                if (string.Compare(Profile.SyncReceivingServerName, detail.SyncSendingServerName, true) == 0
                    && string.Compare(Profile.SyncReceivingSitePhysicalPath, detail.SyncSendingSitePhysicalPath, true) == 0)
                {
                    if (LastSetValue != null && LastSetValue == enable)
                    {
                        return true;
                    }
                }
            }
            // None of the pairings both matched and agreed on the value.
            return false;
        }

    }
}
