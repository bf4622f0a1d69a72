/*
 * Decides whether an eSync run must be treated as an initial sync. It asks the site communication
 * service, for both the local and the remote site of a profile, whether the database is
 * provisioned for sync. Each method logs both answers and returns true when either side is not
 * provisioned, for any scope or for one named scope.
 */
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{
    internal static class InitialSyncDetector
    {
        /// <summary>
        /// Checks whether a provisioned database with at least one scope exists on each side. For
        /// example, local true and remote false gives true; only true on both sides gives false.
        /// </summary>
        internal static bool IsInitialSyncForProfileESync(ISyncProfile basicProfile)
        {
            bool dbProvisionedForSyncAndAnyScopeExistsLocally = SiteCommServiceHelper.IsDBProvisionedForSyncAndAnyScopeExists(basicProfile.SiteUrl, basicProfile.LocalSiteConnString, basicProfile.SitePath);
            bool dbProvisionedForSyncAndAnyScopeExistsRemotely = SiteCommServiceHelper.IsDBProvisionedForSyncAndAnyScopeExists(basicProfile.RemoteUrl, basicProfile.RemoteSiteConnString, basicProfile.RemoteSitePath);

            DebugWriter.WriteLine(DebugArea.ESync, string.Format("dbProvisionedForSyncAndAnyScopeExistsLocally={0}, dbProvisionedForSyncAndAnyScopeExistsRemotely={1}", dbProvisionedForSyncAndAnyScopeExistsLocally, dbProvisionedForSyncAndAnyScopeExistsRemotely));

            return !dbProvisionedForSyncAndAnyScopeExistsLocally || !dbProvisionedForSyncAndAnyScopeExistsRemotely;
        }

        /// <summary>
        /// Applies the same rule to a single scope, checking the same scope name on both sides.
        /// </summary>
        internal static bool IsInitialSyncForSyncScope(ISyncProfile basicProfile, string scopeName)
        {
            bool dbProvisionedForSyncAndScopeExistsLocally = SiteCommServiceHelper.IsDBProvisionedForSyncAndScopeExists(basicProfile.SiteUrl, basicProfile.LocalSiteConnString, basicProfile.SitePath, scopeName);
            bool dbProvisionedForSyncAndScopeExistsRemotely = SiteCommServiceHelper.IsDBProvisionedForSyncAndScopeExists(basicProfile.RemoteUrl, basicProfile.RemoteSiteConnString, basicProfile.RemoteSitePath, scopeName);

            DebugWriter.WriteLine(DebugArea.ESync, string.Format("dbProvisionedForSyncAndScopeExistsLocally={0}, dbProvisionedForSyncAndScopeExistsRemotely={1}, scopeName={2}", dbProvisionedForSyncAndScopeExistsLocally, dbProvisionedForSyncAndScopeExistsRemotely, scopeName));

            return !dbProvisionedForSyncAndScopeExistsLocally || !dbProvisionedForSyncAndScopeExistsRemotely;
        }
    }
}
