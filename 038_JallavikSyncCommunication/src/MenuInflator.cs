/*
 * Turns the menu identifiers listed in a package's XML detail into menu sync criteria on the
 * envelope. The envelope is returned untouched when the package lists none.
 */
using System.Collections.Generic;
using System.Linq;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{
    internal class MenuInflator : IPackageInflator
    {
        /// <summary>
        /// Project <paramref name="package"/> and update <paramref name="envelope"/> with the data.
        /// </summary>
        public PackageSyncEnvelope Inflate(SyncCommunicationScheduledService service, PackageEntity package, PackageSyncEnvelope envelope)
        {
            var menuIds = package.CmsPackageDetail.Descendants("MenuIdentifier");
            if (menuIds.Any())
            {
                envelope.PackageCriteria.SyncedMenuCriteria = new List<MenuSyncCriteria>();
                // Each MenuIdentifier must hold a MenuID child containing a whole number, since
                // long.Parse throws on anything else. Every entry gets null as its second
                // argument.
                envelope.PackageCriteria.SyncedMenuCriteria.AddRange(menuIds.Select(x => MenuSyncCriteria.CreateInstance(long.Parse(x.Element("MenuID").Value),null)).ToList());
                envelope.PackageCriteria.SyncedMenuCriteria = envelope.PackageCriteria.SyncedMenuCriteria.Distinct().ToList();
            }

            return envelope;
        }
    }
}
