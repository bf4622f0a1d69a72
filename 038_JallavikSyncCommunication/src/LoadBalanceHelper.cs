/*
 * Builds the parameter objects for a load-balanced sync run from an existing profile. Both methods
 * fill a fresh LoadBalancerParameters the same way; they differ only in the SyncType they set,
 * content or folders. Neither method changes the caller's profile.
 */
namespace Jallavik.Sync.Communication
{
    using System.Collections.Generic;

    using Jallavik.FileSync.Common;

    internal static class LoadBalanceHelper
    {
        /// <summary>
        /// The profile is cloned first, so the changes to direction, remote-site flag and
        /// all-folders setting land on the copy.
        /// </summary>
        internal static LoadBalancerParameters CreateContentSyncLoadBalanceParams(SyncProfileActions profile, List<string> targetFolderPaths, SyncDirection direction)
        {
            var loadBalanceProfile = new LoadBalancerParameters();
            // The `as` cast gives null if Clone returns some other type, and the next line would
            // then throw.
            loadBalanceProfile.Profile = profile.Clone(profile.RequestState) as SyncProfileActions;
            loadBalanceProfile.Profile.SyncDirection = direction;
            loadBalanceProfile.Profile.IsRemoteSite = false;
            loadBalanceProfile.AllDocsReIndex = false;
            loadBalanceProfile.Profile.SetSyncAllFolders(true);
            loadBalanceProfile.TargetFolderPaths = targetFolderPaths;
            loadBalanceProfile.SyncType = SyncType.Sync_Content;
            loadBalanceProfile.RemoteAddress = profile.RemoteServerName;
            loadBalanceProfile.IsLocalCall = true;
            // The cloned profile carries the `direction` argument, but this outer property takes
            // the source profile's own SyncDirection, so the two can differ.
            loadBalanceProfile.SyncDirection = profile.SyncDirection;

            DebugWriter.WriteLine("esync", "Configured load balance parameters.");

            return loadBalanceProfile;
        }

        /// <summary>
        /// Same steps as CreateContentSyncLoadBalanceParams, with SyncType set to Sync_Folders.
        /// </summary>
        internal static LoadBalancerParameters CreateFolderSyncLoadBalanceParams(SyncProfileActions profile, List<string> targetFolderPaths, SyncDirection direction)
        {
            var loadBalanceProfile = new LoadBalancerParameters();
            loadBalanceProfile.Profile = profile.Clone(profile.RequestState) as SyncProfileActions;
            loadBalanceProfile.Profile.SyncDirection = direction;
            loadBalanceProfile.Profile.IsRemoteSite = false;
            loadBalanceProfile.AllDocsReIndex = false;
            loadBalanceProfile.Profile.SetSyncAllFolders(true);
            loadBalanceProfile.TargetFolderPaths = targetFolderPaths;
            loadBalanceProfile.SyncType = SyncType.Sync_Folders;
            loadBalanceProfile.RemoteAddress = profile.RemoteServerName;
            loadBalanceProfile.IsLocalCall = true;
            loadBalanceProfile.SyncDirection = profile.SyncDirection;

            DebugWriter.WriteLine("esync", "Configured load balance parameters.");

            return loadBalanceProfile;
        }
    }
}
