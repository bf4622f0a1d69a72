/*
 * Collects the package IDs named under PackageDataIdentifier elements of a package's XML detail
 * into the envelope's package-definition criteria. For pull and synchronize profiles, the
 * envelope's own package ID is dropped from that list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{
    internal class PackageDefinitionInflator : IPackageInflator
    {
        /// <summary>
        /// Project <paramref name="package"/> and update <paramref name="envelope"/> with the data.
        /// </summary>
        public PackageSyncEnvelope Inflate(SyncCommunicationScheduledService service, PackageEntity package, PackageSyncEnvelope envelope)
        {
            var packageDefinitionIds = package.CmsPackageDetail.Descendants("PackageDataIdentifier");
            if (packageDefinitionIds.Any())
            {
                envelope.PackageCriteria.SyncedPackageDefnCriteria = new PackageDefnSyncCriteria();
                // Each PackageID child is parsed with Guid.Parse, which throws on malformed text,
                // and is wrapped as a nullable Guid to match the list type.
                envelope.PackageCriteria.SyncedPackageDefnCriteria.PackageIds = packageDefinitionIds.Select(x => new Nullable<Guid>(Guid.Parse(x.Element("PackageID").Value))).ToList();
                //Remove the package if the package is already in syncing.
                if(envelope.SyncProfile.SyncDirection == SyncDirection.Pull || envelope.SyncProfile.SyncDirection == SyncDirection.Synchronize)
                    envelope.PackageCriteria.SyncedPackageDefnCriteria.PackageIds.Remove(envelope.PackageCriteria.PackageId);
                // Duplicates are removed after the removal step, keeping the order in which IDs
                // first appear.
                envelope.PackageCriteria.SyncedPackageDefnCriteria.PackageIds = envelope.PackageCriteria.SyncedPackageDefnCriteria.PackageIds.Distinct().ToList();
            }

            return envelope;
        }
    }
}
