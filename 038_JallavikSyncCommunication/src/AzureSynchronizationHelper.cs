/*
 * Reads the cloud settings serialized in a sync profile's ExternalArgs and returns the storage
 * account name, key, container configuration name and the local site's container address through
 * out parameters. It can also rewrite the profile's RemoteSitePath in place.
 */
using System;
using System.Linq;

using Jallavik.Cloud.Common;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Entities;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// Provides helper methods for Azure synchronization.
    /// </summary>
    internal static class AzureSynchronizationHelper
    {
        /// <summary>
        /// Verifies the external arguments of the specified synchronization parameters.
        /// </summary>
        /// <param name="syncParams">The synchronization parameters.</param>
        /// <param name="storageAccountName">Name of the storage account.</param>
        /// <param name="storageAccountKey">The storage account key.</param>
        /// <param name="containerAddress">The Azure container address.</param>
        /// <param name="containerConfigName">Name of the container configuration.</param>
        internal static void VerifyExternalArgs(SyncProfileActions syncParams, out string storageAccountName, out string storageAccountKey, out string containerAddress, out string containerConfigName)
        {
            // These values are returned when ExternalArgs is null or empty: empty credentials and
            // address, and the config name "azure".
            storageAccountName = "";
            storageAccountKey = "";
            containerConfigName = "azure";
            containerAddress = "";
            if (!string.IsNullOrEmpty(syncParams.ExternalArgs))
            {
                var cloudRequest = Serializer.Deserialize<CloudServiceRequest>(syncParams.ExternalArgs);
                storageAccountName = cloudRequest.StorageAccountID;
                storageAccountKey = cloudRequest.StorageAccountKey;
                containerConfigName = cloudRequest.ContainerConfigName;

                // The deserialized name has already replaced the default, so an empty name goes
                // back to "azure" only when both the account name and key are set. For example, a
                // null name with account "acct" and key "k" gives "azure", but a missing key
                // leaves the name empty.
                if (string.IsNullOrEmpty(containerConfigName) && !string.IsNullOrEmpty(storageAccountName) && !string.IsNullOrEmpty(storageAccountKey))
                {
                    containerConfigName = "azure";
                }
                if (cloudRequest.WebSites != null && cloudRequest.WebSites.Count > 0)
                {
                    // The site path match ignores case and the first match wins. If no site
                    // matches, containerAddress stays empty.
                    SiteInfo site = cloudRequest.WebSites.FirstOrDefault(p => p.LocalSitePath.ToLower() == syncParams.SitePath.ToLower());
                    if (site != null)
                    {
                        containerAddress = site.ContainerAddress;
                    }
                }
                if (cloudRequest.SubscriptionID != null && syncParams.RemoteSitePath.ToLower() == cloudRequest.SubscriptionID.ToLower())
                {
                    // This changes the caller's profile object, so anything that reads syncParams
                    // afterwards sees the replaced path.
                    syncParams.RemoteSitePath = "e:\\approot";
                }
            }
        }
    }
}
