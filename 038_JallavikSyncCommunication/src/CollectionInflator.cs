using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{
    internal class CollectionInflator : IPackageInflator
    {
        /// <summary>
        /// Replaces any existing collection criteria with the CollectionID values found in the
        /// package; reads only the package XML, not the databases.
        /// </summary>
        public PackageSyncEnvelope Inflate(SyncCommunicationScheduledService service, PackageEntity package, PackageSyncEnvelope envelope)
        {
            // locate the collection node(s) in the sync envelope and this is done to check if collection is included in the package
            var collections = package.CmsPackageDetail.Descendants("CollectionIdentifier");

            // Determine if we have a Collection sync request
            if (collections.Any())
            {
                // Initialize the collection object in the envelope
                envelope.PackageCriteria.SyncedCollectionCriteria = new List<CollectionSyncCriteria>();

                // add collection data from the package to the original package envelope
                envelope.PackageCriteria.SyncedCollectionCriteria.AddRange(
                    collections.Select(
                        x => CollectionSyncCriteria.CreateInstance(long.Parse(x.Element("CollectionID").Value))).ToList());

                // Remove duplicate entries                
                envelope.PackageCriteria.SyncedCollectionCriteria =
                    envelope.PackageCriteria.SyncedCollectionCriteria.Distinct().ToList();
            }

            return envelope;
        }
    }
}
