/*
 * Fills the envelope's taxonomy sync criteria from the TaxonomyIdentifier elements in a package's
 * XML detail, creating one criteria for each parsed TaxonomyID.
 */
using System.Collections.Generic;
using System.Linq;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{
    internal class TaxonomyInflator : IPackageInflator
    {
        /// <summary>
        /// Project <paramref name="package"/> and update <paramref name="envelope"/> with the data.
        /// </summary>
        public PackageSyncEnvelope Inflate(SyncCommunicationScheduledService service, PackageEntity package, PackageSyncEnvelope envelope)
        {
            var taxonomyIds = package.CmsPackageDetail.Descendants("TaxonomyIdentifier");
            if (taxonomyIds.Any())
            {
                envelope.PackageCriteria.SyncedTaxonomyCriteria = new List<TaxonomySyncCriteria>();
                envelope.PackageCriteria.SyncedTaxonomyCriteria.AddRange(taxonomyIds.Select(x => TaxonomySyncCriteria.CreateInstance(long.Parse(x.Element("TaxonomyID").Value),null)).ToList());
            }
            // Deduplication sits outside the if, so it also runs when the package lists no
            // taxonomies and acts on whatever list the envelope already holds. Equality is decided
            // by the criteria type itself.
            envelope.PackageCriteria.SyncedTaxonomyCriteria = envelope.PackageCriteria.SyncedTaxonomyCriteria.Distinct().ToList();
            return envelope;
        }
    }
}
